' Prices one custom stile-and-rail door slab from its question answers and sub-unit dimensions,
' and returns a single rounded price. The answers are read from the slab's parent window. The
' slab's parts are then walked in a fixed order: top rail, bottom rail, left stile, right stile,
' intermediate stiles and rails, wood panels, sash infill and glass. For each part, a measured
' width or answer is turned into a pricing-row name held in sBottom, and that row is looked up by
' table number. Flags set by earlier passes steer later ones, so the order matters; for example,
' the right-stile pass reads wide-rail and wide-stile flags from the earlier passes and zeroes
' some of their prices. At the end, the custom part total is weighed against a special
' configuration charge, a lock-table price may replace the component prices, and one of several
' sums is picked by material, panel thickness, folding-window status and the back-to-back
' decision.
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class TaldaNix_2021
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' The Obsolete attribute makes the compiler warn at every call site. The function is Private,
    ''' so only members of this partial class can reach it.
    ''' </summary>
    <Obsolete("Use CustomStileRailDoorPrice(ByVal oCommon As VSACommon, ByVal oSlabSU As Window) As Single")>
    Private Function CustomStileRailDoorPriceOLD(ByVal oCommon As VSACommon, ByVal oSlabSU As Window) As Single
        'Get Unit information
        Dim oParentWindow As AWindow = CSSharedFunctions.GetParentWindow(oSlabSU)
        Dim bDoorWith2RaisedPanels, bDoorCustomWidth, bDoorCustomHeight, bDoorCustomSize, bModifyPanelWidths, bIsInsulated As Boolean
        Dim bIsFoldingWindow, bIsFoldingWindowPriceAsDoor, bFoldingDoor, bIsMultislide, bIntSashFoldingDoor, bEntryDoorCustomLockRailLocation As Boolean
        Dim bIsCrossBuck, bIsVerticalGroove, bIsFlatPanel, bWasSlabModified, bStdStileTopRail2or5_8, bStdBottomRail2or5_8 As Boolean
        Dim bXLBottomRail, b2or5_8Rail, bStdRailOrPostWithLock1, bOneWide, bTwoWide, bThreeWide As Boolean
        Dim bVistaLuxeRailCustomHeight4, bWideStiles_6_12, bCrossRail7, bLockstile_12or9, bWideStiles_6Both, bStrippedStile As Boolean
        Dim bRemod, bRemodbyCustomSizeForPricingException, bCustomStileRail, bCustomDoorPriced, bLockRail8, bDoublePanel As Boolean
        Dim bIsTopRail, bIsBottomRail, bIsLeftStile, bIsRightStile As Boolean
        Dim bTopRailModified, bBottomRailModified, bLeftStileModified, bRightStileModified As Boolean
        Dim bStdStileTopRail2orVLCustomHeight5, bStdTopRail_3or7_4, bStdStileTopRail3, bStdLeftStileTopRail7, bTopRailExemptFromFullLite As Boolean
        Dim bIsDoorLockEntryNoncustomDoorPriced, bIsPanelSize, bIsCustomHeight, bIsCustomWidth, bFoldSlab As Boolean
        Dim bBackToBack, bIsBackToBack, bUseSpecialConfiguration, bIsBackToBackPanel As Boolean
        Dim bIsvolRail1, bIsvolRail2, bIsvolRail3, bIsvolRail4, bIsvolRail5, bFRailExists, bPFVert1 As Boolean
        Dim bIsWoodPanel1, bIsWoodPanel2, bIsWoodPanel1a, bWoodPanel7a, bWoodPanel5, bIsWoodPanel2a, bWoodPanel4, bIsWoodPanel3a As Boolean
        Dim bIsExteriorDoorRST, bIsFoldingDoorOrWindowRST, regular, bIsEntryDoorFullPanel, bGlass1, bGlass2 As Boolean
        ' bIsVistaLuxeOLFL is declared As Object but only ever holds a Boolean. The comparisons
        ' with True made on it later are therefore resolved at run time.
        Dim bIsVistaLuxeOLFL As Object
        Dim iPriceBookID As Integer
        Dim dim1 As Dimension

        Dim dTopRailStdPrice, dtoprailprice1, dtoprailprice2, dBottomRailPrice, dTotBottomRailprice, dXLBottomRailPrice As Single
        Dim dTotalLSRate, dTotalLSPrice, dLockstilePrice, dTotalRSLSPrice, dMatchingStile, dMatchingRail As Single
        Dim dBottomRailWidth, dBottomRailLength, dOverallRailWidth, dToprailLength, dRailNf, dRailNfLam As Single
        Dim dTotalModifiableRailCost, dModifiableRailCost, dModifiableRailCost2, dModifiableRailCost3, dModifiableRailCost4 As Single
        Dim dPFRailPrice1, dPFRailPrice1x, dPFRailPrice1Base, dPFRailPrice2, dPFRailPrice3 As Single
        Dim dPFRailLength1, dPFRailLength2, dPFRailLength3, dPFRailWidth1, dPFRailWidth2, dPFRailWidth3 As Single
        Dim dCrossRailLocationPrice, dNonStdHeightPrice, dNonStdWidthPrice As Single
        Dim dTotalFlatPanelPrice, dFlatPanelPrice, dFlatPanelPrice2, dFlatPanelPrice3, dFlatPanelPrice4 As Single
        Dim dTotalGlassPrice, dGlassWidth, dGlassHeight, dGlasssqft, dGlassWidth2, dGlassHeight2, dGlasssqft2, dGlassprice, dGlassprice2, dLiteCount As Single
        Dim dFWidth, dFHeight, dnomsq, dStileWidth, dStileRateLength, dSRL, dSRLLaminate As Single
        Dim dRStileWidth, dRStileRateLength, dRSRL As Single
        Dim dLockRailLocation, dFrameThicknessMultiplier As Single
        Dim dWoodPanelPrice0, dWoodPanelPrice1, dWoodPanelPrice1x, dWoodPanelPrice2, dWoodPanelPrice2x As Single
        Dim dWoodPanelPrice3, dWoodPanelPrice3x, dWoodPanelPrice4, dWoodPanelPrice4x, dTotalInfillFlatPanel As Single
        Dim dSlabsHeight, dSlabsWidth, dVerticalRailPrice, dPFStilePrice, dExtraSectPrice As Single
        Dim dWoodPanelWidth1, dWoodPanelWidth, dWoodPanelHeight1, dWoodPanelHeight, dWoodPanelHeight2, dWoodPanelHeight3, dWoodPanelHeight4 As Single
        Dim dWoodPanelAreaSqft, dWoodPanelAreaSqft1, dWoodPanelAreaSqft2, dWoodPanelAreaSqft3, dWoodPanelAreaSqft4, dWoodPanelAreaSqft5, dTotalSashAreaSqft As Single
        Dim dframeheight, dframewidth, dframeperimeter, dframeperimeterinches, dframesqft, dframesqft2 As Single
        Dim dCraftsmanExtSectPrice2, dCraftsmanExtSectPrice3, dStandardWidePrice, dSpecialConfigurationCharge, lEurolockPrice, dExtraFramePrice As Single
        Dim dPFStileWidth1, dPFStileWidth2, dPFStileWidth3, dPFStileWidth4, dPFsLength1, dPFsLength2, dPFsLength3, dPFsLength4 As Single
        Dim dPFStopLengthPrice1, dPFStopLengthPrice2, dPFStopLengthPrice3, dPFStopLengthPrice4 As Single
        Dim dFlatPanelPriceGlass, SashLE, dHalfSashAreaSqft As Single
        Dim dPFStileLF, dPFRailLF, dPFRailPrice, dBottomRailLF, dCustomTotal As Single
        ' All money, length and area values are Single. dPrice starts at zero and stays zero on
        ' any branch that assigns nothing; the final check turns that zero into 999998 for doors.
        Dim dPrice As Single = 0

        Dim sDoorType, sMatl, sStyle, sGB, sGlassB, sNomSize, sNomSizeCode, sPanelThickness, sOpt, sModel, sSpeciesBackendValue As String
        Dim sPartialLiteCalculate, sInset, sPartialLiteCalculateGV As String
        Dim sSQL As Object
        ' sBottom carries the current pricing-row name through every pass. Because it is declared
        ' As Object, calls such as Contains on it bind at run time. Each pass resets it to a space
        ' or an empty string before choosing a new name, so a name left by the previous pass
        ' cannot satisfy the next pass's Contains test.
        Dim sBottom As Object = " "
        Dim sGlassCode, sGlassTint As Object
        ' These Objects hold the results of dividing lengths by 12, so at run time they carry
        ' fractional feet values rather than whole numbers.
        Dim dBottomRailLengths, dBottomRailLengths2, dRSRLLaminate As Object
        Dim dvolpfsNf, dPFrl, dvolpfsNf2, dPFrl2, dvolpfsNf3, dPFrl3, dvolpfsNf4 As Object

        'Get Part Question CurrentBackEndValues
        sDoorType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Panel Style")
        ' Every answer is read as a back-end value from the parent window. The string comparisons
        ' below match against these back-end strings, such as "Full Lite", "Extruded", "Wood",
        ' "Oversized" and "SDLT".
        sMatl = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Sash Material")
        sStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Hinging")
        sGB = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Glass", "Glass")
        ' When the glass answer is "Other", the Other Glass answer replaces it. Later tests on
        ' sGB, such as "Single Glazed" or the H-K, Insulated and Solar check for the glass code,
        ' then see the more specific answer.
        If sGB = "Other" Then sGB = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Glass", "Other Glass")
        sGlassB = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Glass", "Glass Type")
        sNomSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Nominal Size", False)
        ' sNomSizeCode starts as a single space. It is filled from attribute table "209" only when
        ' the size is not Oversized, and it is reassigned again by the back-to-back decision near
        ' the end.
        sNomSizeCode = " "
        sPanelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Panel Thickness")
        ' sOpt is the key for several flat lookups further down: the Craftsman extension and trim
        ' rates, the wood non-standard size tables, the raised panel template charge and the frame
        ' thickness multiplier.
        sOpt = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Pricing Lookup", False)
        sModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Model")
        sSpeciesBackendValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Species-Finish-Color", "Sash Species")

        'Find general unit information
        bDoorWith2RaisedPanels = CSSharedFunctions.CC_DoorWithTwoRaisedPanels(oParentWindow)
        ' These unit-level flags come from shared helpers and are not changed by the sub-unit
        ' passes. The one exception is the Modify Panel Widths answer just below, which can force
        ' the custom width and custom size flags on.
        bDoorCustomWidth = CSSharedFunctions.CC_IsCustomWidthUnit(oParentWindow)
        bDoorCustomHeight = CSSharedFunctions.CC_IsCustomHeightUnit(oParentWindow)
        bDoorCustomSize = CSSharedFunctions.CC_IsCustomSizeUnit(oParentWindow)
        bModifyPanelWidths = False
        ' A visible Yes to Modify Panel Widths makes the unit count as custom width and custom
        ' size. That in turn makes it custom-door priced and can add a non-standard width charge.
        ' bModifyPanelWidths also stops the raised panel template charge from being divided across
        ' two-wide or three-wide units.
        dim1 = oParentWindow.Dimensions("Modify Panel Widths") 'TFS 6096
        If Not dim1 Is Nothing Then
            If dim1.Visible Then
                ' Both the question and its chosen answer must be visible. An answer that is not
                ' visible is ignored even if its back-end name is Yes.
                If Not dim1.CurrentAnswer Is Nothing AndAlso dim1.CurrentAnswer.Visible Then
                    If dim1.CurrentAnswerBackendName = "Yes" Then
                        bDoorCustomWidth = True
                        bDoorCustomSize = True
                        bModifyPanelWidths = True
                    End If
                End If
            End If
        End If
        ' bIsInsulated selects the insulated stile rows and lookup tables further down.
        ' bIsMultislide later turns a 4-0 nominal size into Oversized and counts a 5-inch right
        ' stile as stripped.
        bIsInsulated = CSSharedFunctions.CC_InsulatedGlassUnit(oParentWindow)
        bIsFoldingWindow = CSSharedFunctions.CC_IsFoldingWindow(oParentWindow)
        bIsFoldingWindowPriceAsDoor = CSSharedFunctions.CC_IsFoldingWindowPricedAsDoor(oParentWindow)
        bFoldingDoor = CSSharedFunctions.CC_IsFoldingDoor(oParentWindow)
        bIsMultislide = CSSharedFunctions.CC_IsMultiSlide(oParentWindow) 'TFS#3629
        bIntSashFoldingDoor = CSSharedFunctions.CC_IsSpecialRaisedPanelDoor(oParentWindow)
        ' bEntryDoorCustomLockRailLocation starts from the unit helper. The Extruded entry-door
        ' block can only set it to True, never back to False. It feeds the
        ' CrossRailLocationChanged charge, the single-panel choice and the wood back-to-back
        ' exception.
        bEntryDoorCustomLockRailLocation = CSSharedFunctions.CC_CustomLockRailLocation(oParentWindow)
        ' Every flag in this group starts False and is set only by the sub-unit passes below. No
        ' pass reads a value carried over from an earlier call.
        bIsCrossBuck = False
        bIsVerticalGroove = False
        bIsFlatPanel = False
        bWasSlabModified = False
        bStdStileTopRail2or5_8 = False
        bStdBottomRail2or5_8 = False
        bXLBottomRail = False
        b2or5_8Rail = False
        bStdRailOrPostWithLock1 = False

        ' The width-count flags matter in two places. A one-wide unit has no cap on the number of
        ' sash panels priced. On two-wide or three-wide units the template charge is divided by 2
        ' or 3.
        bOneWide = CSSharedFunctions.CC_IsOneWide(oParentWindow)
        bTwoWide = CSSharedFunctions.CC_IsTwoWide(oParentWindow)
        bThreeWide = CSSharedFunctions.CC_IsThreeWide(oParentWindow)
        bVistaLuxeRailCustomHeight4 = False
        bWideStiles_6_12 = False
        bCrossRail7 = False
        bLockstile_12or9 = False
        bWideStiles_6Both = False
        bStrippedStile = False

        ' A remodel size makes the door custom priced. bRemodbyCustomSizeForPricingException
        ' suppresses all the non-standard width and height charges further down.
        bRemod = CSSharedFunctions.CC_IsRemodSize(oParentWindow)
        bRemodbyCustomSizeForPricingException = CSSharedFunctions.CC_IsRemodbyCustomSizeForPricingException(oParentWindow)
        bCustomStileRail = CSSharedFunctions.CC_IsCustomStileRailDoor(oParentWindow)
        bIsTopRail = False
        bIsBottomRail = False
        bIsLeftStile = False
        bIsRightStile = False
        bStdStileTopRail2orVLCustomHeight5 = False
        bStdTopRail_3or7_4 = False
        bStdStileTopRail3 = False
        bStdLeftStileTopRail7 = False
        bCustomDoorPriced = False
        dSpecialConfigurationCharge = 0
        lEurolockPrice = 0
        ' bLockRail8 switches the Extruded lite-over-panel door types from lock table "1776" to
        ' "1794".
        bLockRail8 = CSSharedFunctions.CC_IsLockRail8(oParentWindow)

        bDoublePanel = False
        ' The same price book id is passed to every LookupPricingAttr call in this function, so
        ' all rows are read from one book.
        iPriceBookID = GetPriceBookID(oParentWindow.LibraryObject)
        dSlabsWidth = oSlabSU.Width
        dSlabsHeight = oSlabSU.Height
        ' The frame sizes are rounded copies of the slab width and height. The perimeter and area
        ' below use both the raw and the rounded values.
        dframeheight = MathHelpers.Round(dSlabsHeight, 2, GeneralMath.RoundDirection.vsaRound)
        dframewidth = MathHelpers.Round(dSlabsWidth, 2, GeneralMath.RoundDirection.vsaRound)
        ' The perimeter is in feet. A 36 by 80 inch slab gives (36 + 80) × 2 / 12, about 19.33.
        ' That figure multiplies the PFStiles rate when the door is not back-to-back. The areas
        ' divide by 144 to give square feet, so the same slab is 20 square feet.
        dframeperimeter = (dframewidth + dframeheight) * 2 / 12
        dframeperimeterinches = (dSlabsWidth + dSlabsHeight) * 2 / 12
        dframesqft = dSlabsHeight * dSlabsWidth / 144
        dframesqft2 = dframeheight * dframewidth / 144
        ' The fixed inch deductions below shrink the slab, and one inch is added back on each
        ' axis. For a 36 by 80 slab: 36 − 9.0625 + 1 = 27.9375 and 80 − 12.125 + 1 = 68.875.
        ' dnomsq is then about 13.36 square feet, the area that scales the Craftsman extension and
        ' trim rates on the back-to-back path.
        dFWidth = dSlabsWidth - 4.53125 - 4.53125 + 1
        dFHeight = dSlabsHeight - 4.5625 - 7.5625 + 1
        dnomsq = dFWidth * dFHeight / 144
        dnomsq = MathHelpers.Round(dnomsq, 0.01, GeneralMath.RoundDirection.vsaRound)

        ' A multi-slide unit whose nominal size contains 4-0 is treated as Oversized from here on.
        ' This skips the lock-table lookup, clears custom-door pricing unless the door is Extruded
        ' Full Lite, and keeps the first back-to-back rule from applying.
        If bIsMultislide And sNomSize.Contains("4-0") Then
            sNomSize = "Oversized"
        End If

        bIsCustomHeight = False
        bIsCustomWidth = False

        If Not sDoorType = "Full Lite" And CSSharedFunctions.CC_IsVistaLuxe(oParentWindow) And CSSharedFunctions.CC_IsMultiSlide(oParentWindow) And CSSharedFunctions.IsStileAndRailOverlapProduct(oParentWindow) Then
            bIsCustomHeight = True
        End If

        ' bIsCustomWidth covers CC_IsVistaLuxe doors that are not Full Lite and are folding doors
        ' or folding windows priced as doors. On such units a 5-inch top rail or stile answer
        ' counts as a wide rail or stile, and a 10-inch bottom rail counts as a 12 or 9 rail.
        If Not sDoorType = "Full Lite" And CSSharedFunctions.CC_IsVistaLuxe(oParentWindow) And (CSSharedFunctions.CC_IsFoldingDoor(oParentWindow) Or CSSharedFunctions.CC_IsFoldingWindowPricedAsDoor(oParentWindow)) Then
            bIsCustomWidth = True
        End If

        ' bIsVistaLuxeOLFL marks two cases. The first is a Full Lite CC_IsVistaLuxe folding window
        ' with a visible Yes to Modify Stiles and Rails. The second is a 1 Lite Over 1 Lite
        ' folding CC_IsVistaLuxe window. In this case 5-inch answers become wide stiles or cross
        ' rails, and the default bottom-rail charge is skipped.
        bIsVistaLuxeOLFL = False
        If sDoorType = "Full Lite" And CSSharedFunctions.CC_IsFoldingWindow(oParentWindow) And CSSharedFunctions.CC_IsVistaLuxe(oParentWindow) Then
            bFoldSlab = False
            Dim dimStilesRails As Dimension = oParentWindow.Dimensions("Modify Stiles and Rails")
            ' The four tests are joined with AndAlso, so CurrentAnswer is not read when the
            ' dimension or its answer is Nothing. Visibility is checked last, so a hidden Yes
            ' still fails the test.
            If Not dimStilesRails Is Nothing AndAlso Not dimStilesRails.CurrentAnswer Is Nothing AndAlso dimStilesRails.CurrentAnswer.ToString = "Yes" AndAlso dimStilesRails.Visible Then
                bFoldSlab = True
                bIsVistaLuxeOLFL = True
            End If
        End If

        If sDoorType.Contains("1 Lite Over 1 Lite") And bIsFoldingWindow And CSSharedFunctions.CC_IsVistaLuxe(oParentWindow) Then
            bIsVistaLuxeOLFL = True
        End If

        ' A custom stile-and-rail door, a remodel size or a custom size turns custom pricing on.
        ' The Oversized test must come after those tests so it can override them; it clears the
        ' flag again unless the unit is Extruded Full Lite.
        If bCustomStileRail = True Then bCustomDoorPriced = True
        If bRemod = True Or bDoorCustomSize = True Then bCustomDoorPriced = True
        If sNomSize = "Oversized" Then bCustomDoorPriced = False
        If sNomSize = "Oversized" And sDoorType = "Full Lite" And sMatl = "Extruded" Then bCustomDoorPriced = True

        ' The special configuration charge is read up front from table "175". It must be available
        ' for the comparison with the custom part total near the end, where it either replaces all
        ' rail and stile prices or is set to zero.
        sBottom = "SpecialConfiguration"
        dSpecialConfigurationCharge = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)

        ' Once set, this flag replaces the panel, glass, vertical rail and intermediate prices
        ' with lEurolockPrice in the final sums.
        bIsDoorLockEntryNoncustomDoorPriced = False
        ' Only standard nominal sizes get a lock-table price. For Oversized units lEurolockPrice
        ' stays zero and the lock-entry flag stays False.
        If sNomSize <> "Oversized" Then

            ' bIsPanelSize records that the Extruded price was read under the "Full Lite" door
            ' type. Below, that keeps the result from marking the door as lock-table priced,
            ' although lEurolockPrice is still kept.
            bIsPanelSize = False
            'Get Nominal_size lookup code (Table 1)
            sNomSizeCode = CommonConstants.PK_LookupAttribute(oParentWindow, "209", sNomSize, "-", "-")

            'Get the entry door locks, StandardWide, and overvision price
            If sMatl = "Extruded" Then
                ' Extruded doors other than the four lite-over-panel types are looked up under
                ' "Full Lite". The four listed types use their own door type, from table "1794"
                ' when bLockRail8 is set and from "1776" otherwise.
                If Not (sDoorType = "1 Lite Over 2 Panels" Or sDoorType = "2 Lites Over 2 Panels" Or sDoorType = "1 Lite Over 1 Panel" Or sDoorType = "1 Lite Over Pet Portal") Then
                    lEurolockPrice = DataAccess.LookupPricingAttr("", "1776", sNomSize, "Full Lite", iPriceBookID)
                    bIsPanelSize = True
                ElseIf Not bLockRail8 Then
                    lEurolockPrice = DataAccess.LookupPricingAttr("", "1776", sNomSize, sDoorType, iPriceBookID)
                ElseIf bLockRail8 Then
                    If sDoorType = "1 Lite Over 2 Panels" Or sDoorType = "1 Lite Over 1 Panel" Or sDoorType = "2 Lites Over 2 Panels" Or sDoorType = "1 Lite Over Pet Portal" Then
                        lEurolockPrice = DataAccess.LookupPricingAttr("", "1794", sNomSize, sDoorType, iPriceBookID)
                    End If
                End If
            ElseIf sMatl = "Wood" Then
                If sModel <> "Craftsman" Then
                    lEurolockPrice = DataAccess.LookupPricingAttr("", "1775", sNomSize, sDoorType, iPriceBookID)
                Else
                    ' Craftsman wood doors are keyed by door type and species joined with "||" in
                    ' a named table, with the nominal size as the second key. Other wood models
                    ' use table "1775" by nominal size and door type.
                    sSQL = sDoorType & "||" & sSpeciesBackendValue
                    lEurolockPrice = DataAccess.LookupPricingAttr("XD Craftsman Door Panels 2017", "0", sSQL, sNomSize, iPriceBookID)
                End If
            End If

            ' A result above 999990 is dropped to zero. Every other result, zero included, marks
            ' the door as lock-table priced. The next line then undoes the mark when the price
            ' came from the "Full Lite" lookup used for panel sizes.
            If lEurolockPrice > 999990 Then lEurolockPrice = 0 Else bIsDoorLockEntryNoncustomDoorPriced = True
            If bIsPanelSize Then bIsDoorLockEntryNoncustomDoorPriced = False
        End If

        ' Starting from False on every call matters here: bTopRailModified gates both the reading
        ' of Rail Length and the whole top-rail pricing step below.
        bTopRailModified = False
        bTopRailExemptFromFullLite = False

        'Top rail
        For Each oPFSubUnit As Window In CommonConstants.FindSubUnits(oSlabSU, "Head Rail")
            ' Every dimension of every Head Rail sub-unit is scanned. dOverallRailWidth is not
            ' reset between dimensions, so once a positive width has been read, the answer tests
            ' below also run for each later dimension that has an answer.
            For Each SubDimension As Dimension In oPFSubUnit.Dimensions

                ' A later Top Rail Width or Rail Width dimension overwrites an earlier one, so the
                ' last one read decides the width used by the pricing ladder.
                If SubDimension.DisplayName = "Top Rail Width" Or SubDimension.DisplayName = "Rail Width" Then dOverallRailWidth = SubDimension.Value

                If dOverallRailWidth > 0 Then
                    If Not SubDimension.DisplayName Is Nothing AndAlso Not SubDimension.CurrentAnswer Is Nothing Then
                        ' On Full Lite doors, any answer that neither names Standard nor starts
                        ' with 3 counts as modified. On other door types, any answer that has no 4
                        ' in it and does not start with 3 counts as modified. The Extruded 3-inch
                        ' case is marked modified separately just below.
                        If Not SubDimension.CurrentAnswer.DisplayName.Contains("Standard") And Not SubDimension.CurrentAnswer.DisplayName.StartsWith("3") And sDoorType = "Full Lite" Then
                            bTopRailModified = True
                        ElseIf Not SubDimension.CurrentAnswer.DisplayName.Contains("4") And Not SubDimension.CurrentAnswer.DisplayName.StartsWith("3") And Not sDoorType = "Full Lite" Then
                            bTopRailModified = True
                        End If

                        ' An Extruded 3-inch top rail is priced through the StdTopRail3 row. That
                        ' row skips the table 175 rate and reads only table 176, into
                        ' dtoprailprice2.
                        If sMatl = "Extruded" And SubDimension.CurrentAnswer.DisplayName.StartsWith("3") Then
                            bStdTopRail_3or7_4 = True 'TFS#3632
                            bTopRailModified = True
                        End If

                        ' An Extruded Standard top rail is marked exempt. Paired later with a
                        ' 3-inch standard stile, this clears dLockstilePrice and dtoprailprice2.
                        If sMatl = "Extruded" And SubDimension.CurrentAnswer.DisplayName.Contains("Standard") Then
                            bTopRailExemptFromFullLite = True
                        End If

                        ' The leading digit of the answer picks the class. 6 is always wide. 5 is
                        ' wide only on multi-slide overlap CC_IsVistaLuxe units, in the
                        ' bIsVistaLuxeOLFL case or on bIsCustomWidth units. An Extruded 7 is a
                        ' cross rail, except on Full Lite, where it becomes the standard 7
                        ' stile-and-top-rail case. An Extruded Full Lite 4 is a custom height. A 2
                        ' marks a top rail, plus bStdStileTopRail2or5_8 on Extruded units.
                        If SubDimension.CurrentAnswer.DisplayName.StartsWith("6") Then 'TFS#3209
                            bWideStiles_6_12 = True
                            bTopRailModified = True
                        ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("5") And CSSharedFunctions.CC_IsVistaLuxe(oParentWindow) And CSSharedFunctions.CC_IsMultiSlide(oParentWindow) And CSSharedFunctions.IsStileAndRailOverlapProduct(oParentWindow) Then
                            bWideStiles_6_12 = True
                            bTopRailModified = True
                        ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("5") And bIsVistaLuxeOLFL = True Then
                            bWideStiles_6_12 = True
                            bTopRailModified = True
                        ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("5") And bIsCustomWidth Then 'TFS#3629 & TFS#3834
                            bWideStiles_6_12 = True
                            bTopRailModified = True
                        ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("7") And sMatl = "Extruded" Then 'TFS#3268
                            bCrossRail7 = True
                            bIsTopRail = True
                            bTopRailModified = True
                            ' On Extruded Full Lite doors the 7-inch rail does not count as a top
                            ' rail, so it does not turn off back-to-back pricing. It is handed to
                            ' the StdStileTopRail7 row instead, which the stile passes also use.
                            If sDoorType = "Full Lite" Then
                                bIsTopRail = False
                                bStdLeftStileTopRail7 = True
                                bCrossRail7 = False
                            End If
                        ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("4") And sMatl = "Extruded" And sDoorType = "Full Lite" Then 'TFS#3770
                            bVistaLuxeRailCustomHeight4 = True
                            bIsTopRail = True
                        ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("7") And Not sMatl = "Extruded" Then
                            bIsTopRail = True
                        ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("2") Then 'If there is a lipsill
                            bIsTopRail = True
                            If sMatl = "Extruded" Then
                                bStdStileTopRail2or5_8 = True
                            End If
                        End If
                    End If
                End If

                ' A width below zero read from the earlier dimensions is replaced by the Overall
                ' Rail Width value. This always counts as a modified top rail and sets bIsTopRail.
                If SubDimension.DisplayName = "Overall Rail Width" AndAlso dOverallRailWidth < 0 Then
                    dOverallRailWidth = SubDimension.Value
                    bTopRailModified = True
                    bIsTopRail = True
                End If

                ' Rail Length is kept only after the rail has been marked modified. A length
                ' dimension that comes before the rail is flagged is not captured.
                If bTopRailModified = True Then
                    If SubDimension.DisplayName = "Rail Length" Then dToprailLength = SubDimension.Value
                End If

            Next
        Next

        ' The measured-width ranges are checked before the class flags. For example, 5.5 gives
        ' TopRail6; 8 gives TopRail9 unless bCrossRail7 is set; with no flag set, 11 gives
        ' BottomRail13 and 20 gives BottomRail24. Exactly 6.5625 fails both strict ranges and
        ' falls through to the flag tests.
        If bTopRailModified = True Then
            sBottom = " "
            If dOverallRailWidth > 4.59375 And dOverallRailWidth < 6.5625 Then
                sBottom = "TopRail6"
            ElseIf dOverallRailWidth > 6.5625 And dOverallRailWidth <= 9 And Not bCrossRail7 Then
                sBottom = "TopRail9"
            ElseIf bCrossRail7 Then
                sBottom = "TopRail7"
                bIsTopRail = True
            ElseIf bVistaLuxeRailCustomHeight4 Then
                sBottom = "TopRail4"
            ElseIf bWideStiles_6_12 Then
                sBottom = "TopRail6"
            ElseIf bStdTopRail_3or7_4 Then
                sBottom = "StdTopRail3"
            ElseIf bStdLeftStileTopRail7 Then 'TFS#3434
                sBottom = "StdStileTopRail7"
            ElseIf dOverallRailWidth > 9 And dOverallRailWidth <= 13.25 Then 'TFS#6122
                sBottom = "BottomRail13"
            ElseIf dOverallRailWidth > 13.25 And dOverallRailWidth <= 18 Then 'TFS#6122
                sBottom = "BottomRail18"
            ElseIf dOverallRailWidth > 18 Then
                sBottom = "BottomRail24"
            End If

            ' Only TopRail and BottomRail names are priced here. The other names chosen above,
            ' such as StdTopRail3 and StdStileTopRail7, are left for the exemption checks and the
            ' stile passes. dRailNf is the exact length in feet, and dRailNfLam is the Extruded
            ' laminate length.
            If sBottom.contains("TopRail") Or sBottom.contains("BottomRail") Then
                dToprailLength = MathHelpers.Round(dToprailLength, 2, GeneralMath.RoundDirection.vsaRound)
                dRailNf = dToprailLength / 12
                dRailNfLam = dToprailLength / 12 'TFS#6122
                If sMatl = "Extruded" Then
                    ' The laminate length is rounded with 0.5 and never falls below 2. An 18-inch
                    ' rail (1.5 feet) is therefore charged as 2 feet of laminate.
                    dRailNfLam = MathHelpers.Round(dRailNfLam, 0.5, GeneralMath.RoundDirection.vsaRound)
                    If dRailNfLam < 2 Then dRailNfLam = 2
                End If

                ' TopRail names multiply the table 175 rate by the rail length in feet; BottomRail
                ' names reached from the top-rail pass keep the flat rate. With a 36-inch rail and
                ' a rate of 10, TopRail9 gives 10 × 3 = 30. StdTopRail3 has no table 175 price.
                If sBottom <> "StdTopRail3" Then dTopRailStdPrice = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                If sBottom.contains("TopRail") Then dTopRailStdPrice *= dRailNf

                ' On Extruded units TopRail6 reads two table 176 rows. Its own rate, times
                ' laminate feet, goes into dtoprailprice1. The WideStiles6Both row goes in flat as
                ' dtoprailprice2. Because sBottom is renamed at that point, the TopRail7 and
                ' TopRail9 multiplication below never reaches it. BottomRail names read
                ' dtoprailprice1 flat.
                If sMatl = "Extruded" Then
                    If sBottom <> "TopRail6" And sBottom <> "StdTopRail3" Then
                        dtoprailprice1 = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                    ElseIf sBottom = "TopRail6" Then
                        dtoprailprice1 = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                        dtoprailprice1 *= dRailNfLam 'TFS#6122
                        sBottom = "WideStiles6Both"
                        dtoprailprice2 = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                    ElseIf sBottom = "StdTopRail3" Then
                        dtoprailprice2 = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                    End If
                    If sBottom = "TopRail7" Or sBottom = "TopRail9" Then
                        dtoprailprice1 *= dRailNfLam
                    End If
                End If
                ' Each top-rail part is rounded on its own before the later passes zero or sum it.
                dTopRailStdPrice = MathHelpers.Round(dTopRailStdPrice, 1, GeneralMath.RoundDirection.vsaRound)
                dtoprailprice2 = MathHelpers.Round(dtoprailprice2, 1, GeneralMath.RoundDirection.vsaRound)
                dtoprailprice1 = MathHelpers.Round(dtoprailprice1, 1, GeneralMath.RoundDirection.vsaRound)
            End If
        End If

        'Bottom rail
        bBottomRailModified = False
        ' The bottom-rail pass follows the same pattern over the Sill Rail sub-units. Unlike the
        ' top pass, it reads Rail Length from every dimension, not only after the rail has been
        ' flagged.
        For Each oPFSubUnit As Window In CommonConstants.FindSubUnits(oSlabSU, "Sill Rail")
            For Each SubDimension As Dimension In oPFSubUnit.Dimensions

                If SubDimension.DisplayName = "Bottom Rail Width" Or SubDimension.DisplayName = "Rail Width" Then dBottomRailWidth = SubDimension.Value

                ' And binds tighter than Or in VB, so this reads as (positive width And name is
                ' Bottom Rail Width) Or name is Rail Width. A Rail Width dimension is therefore
                ' classified even when its value is not positive.
                If (dBottomRailWidth > 0 And SubDimension.DisplayName = "Bottom Rail Width" Or SubDimension.DisplayName = "Rail Width") Then

                    If Not SubDimension.DisplayName Is Nothing AndAlso Not SubDimension.CurrentAnswer Is Nothing Then
                        ' A bottom rail counts as modified in three cases. On Full Lite doors, the
                        ' answer is neither Standard nor a NotSupported back-end name. On other
                        ' door types outside the bIsVistaLuxeOLFL case, the answer neither starts
                        ' with 7 nor names Standard. Or the answer is 10 inches on a multi-slide
                        ' overlap CC_IsVistaLuxe unit.
                        If Not SubDimension.CurrentAnswer.DisplayName.Contains("Standard") And Not SubDimension.CurrentAnswer.BackendName.Contains("NotSupported") And sDoorType = "Full Lite" Then
                            bBottomRailModified = True
                        ElseIf Not (SubDimension.CurrentAnswer.DisplayName.StartsWith("7") Or SubDimension.CurrentAnswer.DisplayName.Contains("Standard")) And Not sDoorType = "Full Lite" And Not bIsVistaLuxeOLFL = True Then
                            bBottomRailModified = True
                        ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("10") And CSSharedFunctions.CC_IsVistaLuxe(oParentWindow) And CSSharedFunctions.CC_IsMultiSlide(oParentWindow) And CSSharedFunctions.IsStileAndRailOverlapProduct(oParentWindow) Then
                            bBottomRailModified = True
                        End If

                        ' Once the rail is modified, the leading digits set class flags that the
                        ' name choice below reads in a fixed order. 12, 9 and the listed 10-inch
                        ' cases mark the tall rail. 7, and 5 in the bIsVistaLuxeOLFL case, mark a
                        ' cross rail. 4 marks a custom height, and 2 marks a bottom rail.
                        If bBottomRailModified = True Then
                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("12") Or SubDimension.CurrentAnswer.DisplayName.StartsWith("9") Then
                                bLockstile_12or9 = True 'TFS#3632
                            End If

                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("10") And CSSharedFunctions.CC_IsVistaLuxe(oParentWindow) And CSSharedFunctions.CC_IsMultiSlide(oParentWindow) And CSSharedFunctions.IsStileAndRailOverlapProduct(oParentWindow) Then
                                bLockstile_12or9 = True 'TFS#3703
                            End If

                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("10") And bIsCustomWidth Then
                                bLockstile_12or9 = True 'TFS#3703
                            End If

                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("5") And bIsVistaLuxeOLFL = True Then
                                bCrossRail7 = True
                            End If

                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("10") And bIsVistaLuxeOLFL = True Then
                                bLockstile_12or9 = True
                            End If

                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("4") Then
                                bVistaLuxeRailCustomHeight4 = True 'TFS#3632
                                bIsBottomRail = True
                            End If

                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("7") Then
                                bCrossRail7 = True
                            End If

                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("2") Then
                                bIsBottomRail = True
                                If sMatl = "Extruded" Then
                                    bStdBottomRail2or5_8 = True 'TFS#3632
                                End If
                            End If

                            ' On Wood Full Lite doors, a non-Standard answer sets bIsBottomRail
                            ' unless the rail is a 12 or 9 rail without a top rail. And binds
                            ' tighter than Or, so the test reads Not bLockstile_12or9 Or
                            ' (bLockstile_12or9 And bIsTopRail).
                            If sMatl = "Wood" Then
                                If Not SubDimension.CurrentAnswer.DisplayName.Contains("Standard") And sDoorType = "Full Lite" And (Not bLockstile_12or9 Or bLockstile_12or9 And bIsTopRail) Then 'Enterprise 279788
                                    bIsBottomRail = True
                                End If
                            ElseIf sMatl = "Extruded" Then
                                ' On Extruded units a 3-inch answer counts as a post-with-lock
                                ' rail. This does not apply in the bIsVistaLuxeOLFL case or on
                                ' folding windows priced as doors. A 6-inch answer is the XL rail,
                                ' and a 2-inch answer is the 2 or 5/8 rail.
                                If SubDimension.CurrentAnswer.DisplayName.StartsWith("3") And bIsVistaLuxeOLFL <> True And Not bIsFoldingWindowPriceAsDoor Then
                                    bIsBottomRail = True
                                    bStdRailOrPostWithLock1 = True
                                ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("6") Then
                                    bIsBottomRail = True
                                    bXLBottomRail = True
                                ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("2") Then
                                    bIsBottomRail = True
                                    b2or5_8Rail = True
                                End If
                            End If
                        End If
                    End If
                End If

                ' As on the top rail, a negative width is replaced by the Overall Rail Width
                ' value. The result always counts as a modified bottom rail.
                If Not SubDimension.DisplayName Is Nothing AndAlso SubDimension.DisplayName = "Overall Rail Width" AndAlso dBottomRailWidth < 0 Then
                    dBottomRailWidth = SubDimension.Value
                    bBottomRailModified = True
                    bIsBottomRail = True
                End If

                If SubDimension.DisplayName = "Rail Length" Then dBottomRailLength = SubDimension.Value
            Next
        Next

        ' dBottomRailLengths is the exact length in feet; a 30-inch rail gives 2.5. On Extruded
        ' units dBottomRailLengths2 is re-derived from the unrounded feet with a 0.5 rounding and
        ' a floor of 2, so a 20-inch rail (about 1.67 feet) is charged as 2.
        dBottomRailLength = MathHelpers.Round(dBottomRailLength, 2, GeneralMath.RoundDirection.vsaRound)
        dBottomRailLengths = dBottomRailLength / 12
        dBottomRailLengths2 = dBottomRailLength / 12 'TFS#6122
        If sMatl = "Extruded" Then
            dBottomRailLengths2 = MathHelpers.Round(dBottomRailLengths, 0.5, GeneralMath.RoundDirection.vsaRound)
            If dBottomRailLengths2 < 2 Then dBottomRailLengths2 = 2
        End If

        ' bCrossRail7 and bVistaLuxeRailCustomHeight4 can still be set from the top-rail pass at
        ' this point. A top-rail answer can therefore steer the bottom-rail name when the bottom
        ' rail is modified.
        If bBottomRailModified Then
            sBottom = " "

            ' For Extruded units the first matching case wins. A 12 or 9 rail gives BottomRail12
            ' without a top rail, BottomRail13 with one, and BottomRail12OS on Oversized units.
            ' After that come custom height 4, cross rail 7, XL 6, the 2 or 5/8 rail and the
            ' post-with-lock 3 rail. So a 4-inch flag outranks a 7-inch flag.
            If sMatl = "Extruded" Then
                If Not sNomSize = "Oversized" And bLockstile_12or9 And Not bIsTopRail Then
                    sBottom = "BottomRail12"
                ElseIf sNomSize = "Oversized" And bLockstile_12or9 Then
                    sBottom = "BottomRail12OS"
                ElseIf Not sNomSize = "Oversized" And bLockstile_12or9 And bIsTopRail Then
                    sBottom = "BottomRail13"
                ElseIf bVistaLuxeRailCustomHeight4 Then
                    sBottom = "BottomRail4"
                    bIsBottomRail = True
                ElseIf bCrossRail7 Then
                    sBottom = "BottomRail7"
                ElseIf bXLBottomRail Then
                    sBottom = "BottomRail6"
                    bIsBottomRail = True
                ElseIf b2or5_8Rail Then
                    sBottom = "BottomRail258"
                ElseIf bStdRailOrPostWithLock1 Then 'TFS#3661
                    sBottom = "BottomRail3"
                End If
            ElseIf sMatl = "Wood" Then
                ' For Wood units, a 12 or 9 rail gives the sidelite row on Full Lite sidelites and
                ' otherwise BottomRail12 or BottomRail13. Failing that, the measured width
                ' decides: 10 gives BottomRail13, 15 gives BottomRail18, 20 gives BottomRail24.
                ' Exactly 7.5625 or 6.9375 matches none of the width cases, so no row is priced.
                If bLockstile_12or9 And sStyle = "Sidelite" And sDoorType = "Full Lite" Then
                    sBottom = "BottomRail12Sdlt"
                ElseIf bLockstile_12or9 And Not bIsBottomRail And sDoorType = "Full Lite" Then
                    sBottom = "BottomRail12"
                ElseIf bLockstile_12or9 And bIsBottomRail Then
                    sBottom = "BottomRail13"
                ElseIf dBottomRailWidth < 13.25 And Not dBottomRailWidth = 7.5625 And Not dBottomRailWidth = 6.9375 Then
                    '9x13
                    sBottom = "BottomRail13"
                ElseIf dBottomRailWidth <= 18 And Not dBottomRailWidth = 7.5625 And Not dBottomRailWidth = 6.9375 Then
                    '13x18
                    sBottom = "BottomRail18"
                ElseIf dBottomRailWidth > 18 Then
                    '18x24
                    sBottom = "BottomRail24"
                End If
            End If

            ' Extruded Full Lite doors rename the 12, 4 and 6 rails to their Std rows and clear
            ' bIsBottomRail. Those rails then skip the table 175 rate, are priced only through
            ' dXLBottomRailPrice, and no longer count toward the rail flags that turn off
            ' back-to-back pricing.
            If sDoorType = "Full Lite" And sMatl = "Extruded" Then
                If sBottom.contains("BottomRail12") And Not sNomSize = "Oversized" Then
                    sBottom = "StdBottomRail12"
                    bIsBottomRail = False
                ElseIf sBottom.contains("BottomRail12") And sNomSize = "Oversized" Then
                    sBottom = "BottomRail12OS"
                    bIsBottomRail = False
                ElseIf sBottom = "BottomRail4" Then
                    sBottom = "StdBottomRail4"
                    bIsBottomRail = False
                ElseIf sBottom = "BottomRail6" Then
                    sBottom = "StdBottomRail6"
                    bIsBottomRail = False
                End If
            End If

            ' Names without Std read a flat table 175 price into dBottomRailPrice. Std names skip
            ' table 175 entirely.
            If sBottom.contains("BottomRail") Then
                If Not sBottom.contains("StdBottomRail") Then
                    dBottomRailPrice = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                End If
                ' On Extruded units, ordinary names read table 176 into dTotBottomRailprice, times
                ' laminate feet. BottomRail12 reads its own row flat into dXLBottomRailPrice and
                ' then the BottomRail12OS row. That second row is multiplied because sBottom is
                ' renamed before the multiply test. With an XL price of 40, a 12OS price of 12 and
                ' 3 laminate feet, the rail costs 40 + 36. Std names read only the flat XL price.
                If sMatl = "Extruded" Then
                    If sBottom <> "BottomRail12" And Not sBottom.contains("StdBottomRail") Then 'Enterprise 259556
                        dTotBottomRailprice = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                    ElseIf sBottom = "BottomRail12" Or sBottom.contains("StdBottomRail") Then
                        dXLBottomRailPrice = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                        If Not sBottom.contains("StdBottomRail") Then 'Enterprise 259556
                            sBottom = "BottomRail12OS"
                            dTotBottomRailprice = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                        End If
                    End If
                    If sBottom <> "BottomRail12" And Not sBottom.contains("StdBottomRail") Then 'Enterprise 259556
                        dTotBottomRailprice = dTotBottomRailprice * dBottomRailLengths2 'TFS#6122
                    End If
                End If
                dBottomRailPrice = MathHelpers.Round(dBottomRailPrice, 1, GeneralMath.RoundDirection.vsaRound) 'TFS#6122
                dXLBottomRailPrice = MathHelpers.Round(dXLBottomRailPrice, 1, GeneralMath.RoundDirection.vsaRound) 'TFS#6122
                dTotBottomRailprice = MathHelpers.Round(dTotBottomRailprice, 1, GeneralMath.RoundDirection.vsaRound) 'TFS#6122
            End If
        End If

        'Left stile
        bLeftStileModified = False
        ' The rail passes may have set these three flags. Clearing them means the top and bottom
        ' rail answers cannot choose the left-stile row; only the stile answers below set them
        ' again.
        bStdStileTopRail2orVLCustomHeight5 = False 'TFS#3632
        bVistaLuxeRailCustomHeight4 = False 'TFS#3632
        bCrossRail7 = False 'TFS#3632
        For Each oPFSubUnit As Window In CommonConstants.FindSubUnits(oSlabSU, "Left Stile")
            For Each SubDimension As Dimension In oPFSubUnit.Dimensions

                ' Both Stile Width and Overall Stile Width are classified. The last width read is
                ' the one used by the Wood width ranges below.
                If SubDimension.DisplayName = "Stile Width" Or SubDimension.DisplayName = "Overall Stile Width" Then

                    dStileWidth = SubDimension.Value

                    If Not SubDimension.DisplayName Is Nothing AndAlso Not SubDimension.CurrentAnswer Is Nothing Then
                        ' On Full Lite doors, any answer not naming Standard and not starting with
                        ' 3 or 4 counts as modified. 5-inch answers count on multi-slide overlap
                        ' CC_IsVistaLuxe units, on bIsCustomWidth units and in the
                        ' bIsVistaLuxeOLFL case. Other door types count any answer not starting
                        ' with 3 or 4, except on "Craftsman" and SDLT units. SDLT units mark only
                        ' bIsLeftStile, and a Standard SDLT answer counts only when a top or
                        ' bottom rail is flagged.
                        If Not SubDimension.CurrentAnswer.DisplayName.Contains("Standard") And Not SubDimension.CurrentAnswer.DisplayName.StartsWith("3") And Not SubDimension.CurrentAnswer.DisplayName.StartsWith("4") And sDoorType = "Full Lite" Then
                            bLeftStileModified = True 'TFS#3268
                            If sDoorType <> "Full Lite" Then
                                bIsLeftStile = True
                            End If
                        ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("5") And CSSharedFunctions.CC_IsVistaLuxe(oParentWindow) And CSSharedFunctions.CC_IsMultiSlide(oParentWindow) And CSSharedFunctions.IsStileAndRailOverlapProduct(oParentWindow) Then 'TFS#3632
                            bLeftStileModified = True
                            If sDoorType <> "Full Lite" Then
                                bIsLeftStile = True
                            End If
                        ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("5") And bIsCustomWidth Then 'TFS#3629 & TFS#3834
                            bLeftStileModified = True
                            If sDoorType <> "Full Lite" Then
                                bIsLeftStile = True
                            End If
                        ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("5") And bIsVistaLuxeOLFL = True Then
                            bLeftStileModified = True
                        ElseIf Not SubDimension.CurrentAnswer.DisplayName.StartsWith("4") And Not sModel = "Craftsman" And Not SubDimension.CurrentAnswer.DisplayName.StartsWith("3") And Not sDoorType = "Full Lite" And Not sStyle = "SDLT" Then
                            bLeftStileModified = True
                        ElseIf sStyle = "SDLT" And Not SubDimension.CurrentAnswer.DisplayName.Contains("Standard") Then
                            bIsLeftStile = True
                        ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("Standard") And sStyle = "SDLT" And (bIsBottomRail Or bIsTopRail) Then
                            bLeftStileModified = True
                        End If

                        'TFS#3625 lock stile 3 backer price change
                        If sMatl = "Extruded" And sDoorType = "Full Lite" And SubDimension.CurrentAnswer.DisplayName.StartsWith("3") Then
                            ' On Extruded Full Lite doors a 3-inch stile is forced to modified,
                            ' even though the Full Lite test above leaves 3 out. This lets it
                            ' reach the StdStileTopRail3 row below.
                            bLeftStileModified = True
                        End If

                        If sMatl = "Extruded" And sDoorType = "Full Lite" And SubDimension.CurrentAnswer.DisplayName.StartsWith("7") Then
                            bLeftStileModified = True
                        End If

                        ' Once modified, the answer's leading digit sets the row flags. 6 marks
                        ' both stiles wide. 7 marks a cross rail, except on Extruded Full Lite
                        ' doors, where it becomes the standard 7 stile-and-top-rail row. 4 and 3
                        ' mark a custom height. A Standard SDLT answer marks the deduct row.
                        If bLeftStileModified = True Then
                            'TFS#3209
                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("6") Then
                                bWideStiles_6Both = True
                            End If

                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("7") Then
                                bCrossRail7 = True
                                bIsLeftStile = True
                                If sMatl = "Extruded" And sDoorType = "Full Lite" Then
                                    bIsLeftStile = False
                                    bCrossRail7 = False
                                    bStdLeftStileTopRail7 = True 'TFS#3434
                                End If
                            End If

                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("4") Or SubDimension.CurrentAnswer.DisplayName.StartsWith("3") Then 'TFS#3632
                                bVistaLuxeRailCustomHeight4 = True
                            End If

                            ' This test must stay after the 4-or-3 test above. It clears the
                            ' custom-height flag that a 3-inch answer just set, so an Extruded
                            ' Full Lite 3-inch stile is priced as StdStileTopRail3 rather than
                            ' Stiles4.
                            If sMatl = "Extruded" And sDoorType = "Full Lite" And SubDimension.CurrentAnswer.DisplayName.StartsWith("3") Then 'TFS#3111
                                bStdStileTopRail3 = True 'TFS#3632
                                bVistaLuxeRailCustomHeight4 = False
                            End If

                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("Standard") And sStyle = "SDLT" Then
                                bStdStileTopRail2orVLCustomHeight5 = True 'TFS#3632
                                bIsLeftStile = True
                            End If
                            'TFS#3025
                            If Not SubDimension.CurrentAnswer.DisplayName.StartsWith("Standard") And sStyle = "SDLT" Then
                                bIsLeftStile = True
                            End If

                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("5") And CSSharedFunctions.CC_IsVistaLuxe(oParentWindow) And CSSharedFunctions.CC_IsMultiSlide(oParentWindow) And CSSharedFunctions.IsStileAndRailOverlapProduct(oParentWindow) Then 'TFS#3703
                                bWideStiles_6Both = True
                            End If

                            'TFS#3629 & TFS#3834
                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("5") And bIsCustomWidth Then
                                bWideStiles_6Both = True
                            End If

                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("5") And bIsVistaLuxeOLFL = True Then
                                bWideStiles_6Both = True
                            End If
                        End If
                    End If
                End If

                ' As on the rails, a width below zero is replaced by the Overall Stile Width
                ' value. That value also marks bIsLeftStile.
                If SubDimension.DisplayName = "Overall Stile Width" AndAlso dStileWidth < 0 Then
                    dStileWidth = SubDimension.Value
                    bIsLeftStile = True
                End If

                ' Stile Length is captured only after the stile has been marked modified. A length
                ' read before that point leaves dStileRateLength at zero.
                If bLeftStileModified = True Then
                    If SubDimension.DisplayName = "Stile Length" Then dStileRateLength = SubDimension.Value
                End If

            Next
        Next

        ' On Wood units with a 6-inch top rail (bWideStiles_6_12), a stile width from 5.9 to
        ' 6.0314 is priced as one combined row. On standard sizes the row depends on the glazing,
        ' and insulated glass takes priority over the glass answer. If no glazing answer matches,
        ' sBottom stays a space and no stile price is read.
        If bLeftStileModified Then
            sBottom = " "
            If sMatl <> "Extruded" Then
                ' bWasSlabModified is set on the standard-size path only. The custom-size path
                ' instead uses WideStiles6Both and clears the top rail's table 175 price.
                If Not bDoorCustomSize And (dStileWidth >= 5.9 And dStileWidth <= 6.0314) And bWideStiles_6_12 Then
                    bWasSlabModified = True
                    If bIsInsulated Then
                        sBottom = "WideStiles6StdIns"
                    ElseIf sGB = "Single Glazed" Then
                        sBottom = "WideStiles6StdSgl"
                    ElseIf sGB = "No Glass - Open for Insulated" Or sGB = "No Glass - Open for Single Glazed" Then
                        sBottom = "WideStiles6StdNGI"
                    End If
                ElseIf bDoorCustomSize And (dStileWidth >= 5.9 And dStileWidth <= 6.0314) And bWideStiles_6_12 Then
                    sBottom = "WideStiles6Both"
                    dTopRailStdPrice = 0
                    'End of 6/4/2021 TFS#4504&4505
                ElseIf dStileWidth > 2.625 And dStileWidth < 4.5 Then
                    ' The remaining Wood widths fall into ranges: 3.5 gives WideStiles4, 5 gives
                    ' WideStiles6 and 7 gives WideStiles9. Widths of 2.625 or less, from 4.5 to
                    ' 4.6, or above 9 match nothing and are not priced.
                    sBottom = "WideStiles4"
                ElseIf dStileWidth <= 6.0625 And dStileWidth > 4.6 Then
                    sBottom = "WideStiles6"
                ElseIf dStileWidth <= 9 And dStileWidth > 6 Then
                    sBottom = "WideStiles9"
                End If
            ElseIf sMatl = "Extruded" Then
                ' On Extruded units the first matching flag wins. Both stiles wide gives
                ' WideStiles6Both, but only when no bottom rail is flagged and the unit is not a
                ' folding door or window; otherwise it gives Stiles6. Then come cross rail 7,
                ' custom height 4, the standard 3 and deduct rows, and the standard 7 row.
                If bWideStiles_6Both And Not bIsBottomRail And Not bFoldingDoor And Not bIsFoldingWindow Then
                    sBottom = "WideStiles6Both"
                ElseIf bCrossRail7 Then
                    sBottom = "Stiles7"
                    bIsLeftStile = True
                ElseIf bWideStiles_6Both Then
                    sBottom = "Stiles6"
                ElseIf bVistaLuxeRailCustomHeight4 Then
                    sBottom = "Stiles4"
                ElseIf bStdStileTopRail3 Then
                    sBottom = "StdStileTopRail3" 'TFS#3111
                ElseIf bStdStileTopRail2orVLCustomHeight5 Then
                    sBottom = "Stiles258deduct" 'TFS#3629 & TFS#3834
                ElseIf bStdLeftStileTopRail7 Then 'TFS#3434
                    sBottom = "StdStileTopRail7"
                End If

                ' When the combined WideStiles6Both row covers a 6-inch stile together with a
                ' 6-inch top rail, dOverallRailWidth is cleared. The standard 3 and 7 rows clear
                ' dtoprailprice2, so the top rail's secondary table 176 price is not also added.
                If bWideStiles_6_12 And sBottom = "WideStiles6Both" Then dOverallRailWidth = 0
                If bStdStileTopRail3 And sBottom = "StdStileTopRail3" Then dtoprailprice2 = 0 'TFS#3632
                If bStdLeftStileTopRail7 And sBottom = "StdStileTopRail7" Then dtoprailprice2 = 0 'TFS#3434
            End If

            ' Stile rates are per foot of stile length. An 84-inch stile (7 feet) at a table 175
            ' rate of 5 gives 35. On Extruded units the laminate length is rounded with 0.5 and
            ' never falls below 2, as on the rails.
            If sBottom.contains("Stile") Then
                dStileRateLength = MathHelpers.Round(dStileRateLength, 2, GeneralMath.RoundDirection.vsaRound)
                dSRL = dStileRateLength / 12
                dSRLLaminate = dSRL

                If sMatl = "Extruded" Then
                    'TFS#3268
                    dSRLLaminate = MathHelpers.Round(dSRLLaminate, 0.5, GeneralMath.RoundDirection.vsaRound)
                    If dSRLLaminate < 2 Then dSRLLaminate = 2
                End If

                ' The standard 3 and 7 rows skip table 175 entirely. Rows whose names contain Std
                ' or Special, and the WideStiles4, Stiles258deduct and WideStiles6Both rows, keep
                ' a flat rate instead of a per-foot one.
                If sBottom <> "" And Not sBottom = "StdStileTopRail3" And Not sBottom = "StdStileTopRail7" Then 'TFS#3632
                    dTotalLSRate = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    If Not sBottom.contains("Std") And Not sBottom.contains("Special") And Not sBottom = "WideStiles4" And Not sBottom = "Stiles258deduct" And Not sBottom = "WideStiles6Both" Then
                        dTotalLSRate *= dSRL
                    End If
                End If

                ' WideStiles6Both and the standard 3 and 7 rows read a flat table 176 price into
                ' dLockstilePrice. WideStiles6Both is then renamed Stiles6, so dTotalLSPrice also
                ' reads the Stiles6 row.
                If sMatl = "Extruded" Then
                    If sBottom = "WideStiles6Both" Or sBottom = "StdStileTopRail3" Or sBottom = "StdStileTopRail7" Then
                        dLockstilePrice = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                    End If
                    If sBottom = "WideStiles6Both" Then sBottom = "Stiles6"

                    If sBottom <> "StdStileTopRail3" And sBottom <> "StdStileTopRail7" Then
                        dTotalLSPrice = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)

                        ' Names containing 7 or 4, plus Stiles6 and Stiles258deduct, are
                        ' multiplied by the laminate feet. A 1.5-foot stile is therefore charged
                        ' as 2 feet.
                        If sBottom.contains("7") Or sBottom.contains("4") Or sBottom = "Stiles6" Or sBottom = "Stiles258deduct" Then 'TFS#3703
                            dTotalLSPrice *= dSRLLaminate 'TFS#3268
                        End If
                    End If
                End If
                dTotalLSRate = MathHelpers.Round(dTotalLSRate, 1, GeneralMath.RoundDirection.vsaRound) 'TFS#6122
                dLockstilePrice = MathHelpers.Round(dLockstilePrice, 1, GeneralMath.RoundDirection.vsaRound)
                dTotalLSPrice = MathHelpers.Round(dTotalLSPrice, 1, GeneralMath.RoundDirection.vsaRound) 'TFS#6122
            End If
        End If

        'Right stile
        bRightStileModified = False
        ' This reset sits outside the right-stile If. Without it, a name left by the top-rail or
        ' left-stile pass, such as WideStiles6Both, would satisfy the "Stile" test at the
        ' right-stile pricing step even when the right stile is unmodified.
        sBottom = " "

        ' The right-stile pass mirrors the left one. It records wide stiles as bStrippedStile
        ' rather than bWideStiles_6Both. The Full Lite branch also sets bIsRightStile, which keeps
        ' back-to-back pricing off.
        For Each oPFSubUnit As Window In CommonConstants.FindSubUnits(oSlabSU, "Right Stile")
            For Each SubDimension As Dimension In oPFSubUnit.Dimensions

                If SubDimension.DisplayName = "Stile Width" Or SubDimension.DisplayName = "Overall Stile Width" Then

                    dRStileWidth = SubDimension.Value

                    If Not SubDimension.DisplayName Is Nothing AndAlso Not SubDimension.CurrentAnswer Is Nothing Then
                        If Not SubDimension.CurrentAnswer.DisplayName.Contains("Standard") And Not SubDimension.CurrentAnswer.DisplayName.StartsWith("3") And Not SubDimension.CurrentAnswer.DisplayName.StartsWith("4") And sDoorType = "Full Lite" Then
                            bRightStileModified = True
                            bIsRightStile = True
                        ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("5") And CSSharedFunctions.CC_IsVistaLuxe(oParentWindow) And CSSharedFunctions.CC_IsMultiSlide(oParentWindow) And CSSharedFunctions.IsStileAndRailOverlapProduct(oParentWindow) Then 'TFS#3703
                            bRightStileModified = True
                        ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("5") And bIsCustomWidth Then 'TFS#3629 & TFS#3834
                            bRightStileModified = True
                        ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("5") And bIsVistaLuxeOLFL = True Then
                            bRightStileModified = True
                        ElseIf Not SubDimension.CurrentAnswer.DisplayName.StartsWith("4") And Not sModel = "Craftsman" And Not SubDimension.CurrentAnswer.DisplayName.StartsWith("3") And Not sDoorType = "Full Lite" And Not sStyle = "SDLT" Then 'TFS#3657 & TFS#3678
                            bRightStileModified = True
                        ElseIf sStyle = "SDLT" And Not SubDimension.CurrentAnswer.DisplayName.Contains("Standard") Then
                            bIsRightStile = True
                        ElseIf SubDimension.CurrentAnswer.DisplayName.StartsWith("Standard") And sStyle = "SDLT" And (bIsBottomRail Or bIsTopRail) Then
                            bRightStileModified = True
                        End If

                        If sMatl = "Extruded" And sDoorType = "Full Lite" And SubDimension.CurrentAnswer.DisplayName.StartsWith("3") Then
                            bRightStileModified = True
                        End If

                        If sMatl = "Extruded" And sDoorType = "Full Lite" And SubDimension.CurrentAnswer.DisplayName.StartsWith("7") Then
                            bRightStileModified = True
                        End If

                        ' 6-inch answers and multi-slide 5-inch answers mark the stile as
                        ' stripped. 7, 4 and 3 set the cross rail and custom-height flags, which
                        ' may already be set from the left-stile pass. A left-stile 7 can
                        ' therefore steer the right-stile name.
                        If bRightStileModified = True Then
                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("6") Then
                                bStrippedStile = True
                            End If

                            If bIsMultislide And SubDimension.CurrentAnswer.DisplayName.StartsWith("5") Then
                                bStrippedStile = True
                            End If

                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("7") Then
                                bCrossRail7 = True
                                bIsRightStile = True
                                If sMatl = "Extruded" And sDoorType = "Full Lite" Then
                                    bIsRightStile = False
                                    bCrossRail7 = False
                                    bStdLeftStileTopRail7 = True
                                End If
                            End If

                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("4") Or SubDimension.CurrentAnswer.DisplayName.StartsWith("3") Then 'TFS#3632
                                bVistaLuxeRailCustomHeight4 = True
                            End If

                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("5") And bIsVistaLuxeOLFL = True Then
                                bStrippedStile = True
                            End If

                            If SubDimension.CurrentAnswer.DisplayName.StartsWith("Standard") And sStyle = "SDLT" Then
                                bStdStileTopRail2orVLCustomHeight5 = True 'TFS#3632
                                bIsRightStile = True
                            End If

                            If Not SubDimension.CurrentAnswer.DisplayName.StartsWith("Standard") And sStyle = "SDLT" Then
                                bIsRightStile = True
                            End If

                            ' This must stay after the 4-or-3 test for the same reason as on the
                            ' left stile: it clears the custom-height flag so an Extruded Full
                            ' Lite 3-inch stile is priced as StdStileTopRail3.
                            If sMatl = "Extruded" And sDoorType = "Full Lite" And SubDimension.CurrentAnswer.DisplayName.StartsWith("3") Then 'TFS#3111 & #4531
                                bStdStileTopRail3 = True 'TFS#3632
                                bVistaLuxeRailCustomHeight4 = False
                            End If
                        End If
                    End If
                End If

                ' As on the left stile, a width below zero is replaced by the Overall Stile Width
                ' value, and that value marks bIsRightStile.
                If SubDimension.DisplayName = "Overall Stile Width" AndAlso dRStileWidth < 0 Then
                    dRStileWidth = SubDimension.Value
                    bIsRightStile = True
                End If

                If bRightStileModified = True Then
                    If SubDimension.DisplayName = "Stile Length" Then dRStileRateLength = SubDimension.Value
                End If

            Next
        Next

        ' Unlike the left stile, the Wood 5.9 to 6.0314 band here does not need a 6-inch top rail.
        ' On custom sizes it uses WideStiles6Special, which keeps a flat rate because of the
        ' Special test further down. The other width ranges match the left stile.
        If bRightStileModified Then
            sBottom = " "
            If sMatl <> "Extruded" Then
                If Not bDoorCustomSize And (dRStileWidth >= 5.9 And dRStileWidth <= 6.0314) Then
                    bWasSlabModified = True
                    If bIsInsulated Then
                        sBottom = "WideStiles6StdIns"
                    ElseIf sGB = "Single Glazed" Then
                        sBottom = "WideStiles6StdSgl"
                    ElseIf sGB = "No Glass - Open for Insulated" Or sGB = "No Glass - Open for Single Glazed" Then
                        sBottom = "WideStiles6StdNGI"
                    End If
                ElseIf bDoorCustomSize And (dRStileWidth >= 5.9 And dRStileWidth <= 6.0314) Then 'TFS#3703
                    sBottom = "WideStiles6Special"
                ElseIf dRStileWidth > 2.625 And dRStileWidth < 4.5 Then
                    sBottom = "WideStiles4"
                ElseIf dRStileWidth <= 6.0625 And dRStileWidth > 4.6 Then
                    sBottom = "WideStiles6"
                ElseIf dRStileWidth <= 9 And dRStileWidth > 6 Then 'TFS#3703
                    sBottom = "WideStiles9"
                End If
            ElseIf sMatl = "Extruded" Then
                ' On Extruded units a stripped stile gives WideStiles6 unless the unit is a
                ' folding door or window, where it gives Stiles6. Between the deduct row and
                ' StdStileTopRail3, the priority here is the reverse of the left stile's order.
                If bStrippedStile And Not bFoldingDoor And Not bIsFoldingWindow Then
                    sBottom = "WideStiles6"
                ElseIf bCrossRail7 Then
                    sBottom = "Stiles7"
                    bIsRightStile = True
                ElseIf bStrippedStile Then
                    sBottom = "Stiles6"
                ElseIf bVistaLuxeRailCustomHeight4 Then 'TFS#3632
                    sBottom = "Stiles4"
                ElseIf bStdStileTopRail2orVLCustomHeight5 Then 'TFS#3632
                    sBottom = "Stiles258deduct" 'TFS#3629 & TFS#3834
                ElseIf bStdStileTopRail3 Then 'TFS#3632
                    sBottom = "StdStileTopRail3"
                ElseIf bStdLeftStileTopRail7 Then
                    sBottom = "StdStileTopRail7" 'TFS#3434
                End If
            End If

            ' This block reconciles the wide flags from all four passes. If the top rail, both
            ' stiles and a 12 or 9 bottom rail are all wide, WideStiles6and12 covers them. If
            ' there is no bottom rail flag, WideStiles6Both covers the top rail and stiles. Either
            ' way the separate rail and left-stile prices for that material are zeroed, and the
            ' stile flags are cleared so they stop blocking back-to-back pricing.
            If bWideStiles_6_12 And bWideStiles_6Both And bStrippedStile And bLockstile_12or9 Then
                bWideStiles_6_12 = True
                sBottom = "WideStiles6and12"
                If sMatl <> "Extruded" Then
                    dBottomRailPrice = 0
                    dTopRailStdPrice = 0
                    dTotalLSRate = 0
                    bIsLeftStile = False
                    bIsRightStile = False
                Else
                    dXLBottomRailPrice = 0
                    dtoprailprice2 = 0
                    dLockstilePrice = 0
                    bIsLeftStile = False
                    bIsRightStile = False
                End If
            ElseIf bWideStiles_6_12 And Not bIsBottomRail And bWideStiles_6Both And bStrippedStile Then
                bWideStiles_6_12 = True
                sBottom = "WideStiles6Both"
                If sMatl <> "Extruded" Then
                    dBottomRailPrice = 0
                    dTopRailStdPrice = 0
                    dTotalLSRate = 0
                    bIsLeftStile = False
                    bIsRightStile = False
                Else
                    dXLBottomRailPrice = 0
                    dtoprailprice2 = 0
                    dLockstilePrice = 0
                    bIsLeftStile = False
                    bIsRightStile = False
                End If
            ElseIf Not bWideStiles_6_12 And bWideStiles_6Both And bStrippedStile And Not bIsVistaLuxeOLFL = True Then
                ' Both stiles are wide without a wide top rail, outside the bIsVistaLuxeOLFL case.
                ' Only the left lock-stile price is cleared, plus the left table 175 rate on Wood.
                sBottom = "WideStiles6Both"
                dLockstilePrice = 0
                bIsLeftStile = False
                bIsRightStile = False
                If sMatl = "Wood" Then dTotalLSRate = 0
            ElseIf bWideStiles_6Both And bStrippedStile And bIsVistaLuxeOLFL = True Then 'TFS#3635 & TFS#3839
                ' In the bIsVistaLuxeOLFL case every left and right stile price is cleared. The
                ' right stile's table 175 lookup further down is also skipped for this name.
                sBottom = "WideStiles6Both"
                dLockstilePrice = 0
                dTotalLSPrice = 0
                dTotalLSRate = 0
                dTotalRSLSPrice = 0
                bIsLeftStile = False
                bIsRightStile = False
            ElseIf Not bWideStiles_6_12 And Not bWideStiles_6Both And bStrippedStile Then
                ' A wide right stile on its own still switches to WideStiles6Both, but nothing
                ' already priced is zeroed.
                sBottom = "WideStiles6Both"
                bIsLeftStile = False
                bIsRightStile = False
            ElseIf bWideStiles_6_12 And Not bIsBottomRail And (bWideStiles_6Both Or bStrippedStile) Then 'TFS#3629 & TFS#3834
                ' A wide top rail with either stile wide, and no bottom rail flagged, clears the
                ' top rail's standard and secondary prices and the left lock-stile price.
                sBottom = "WideStiles6Both"
                dTopRailStdPrice = 0
                dLockstilePrice = 0
                dtoprailprice2 = 0
                bIsLeftStile = False
                bIsRightStile = False
            Else
                ' When no pattern matches, all four wide flags are cleared.
                bWideStiles_6_12 = False
                bLockstile_12or9 = False
                bWideStiles_6Both = False
                bStrippedStile = False
            End If
        End If

        'TFS# 3865 & TFS# 3419
        If bStdTopRail_3or7_4 And bStdStileTopRail3 Or bStdStileTopRail3 And bTopRailExemptFromFullLite Then
            ' And binds tighter than Or, so the condition reads (standard 3 top rail And standard
            ' 3 stile) Or (standard 3 stile And exempt Standard top rail). Either pairing clears
            ' the lock-stile and secondary top-rail prices.
            dLockstilePrice = 0
            dtoprailprice2 = 0 'TFS#3555 lockstile 3 backer price change
        End If

        ' sBottom here holds the right-stile name, so this only runs when the right stile itself
        ' resolved to StdStileTopRail7.
        If bStdLeftStileTopRail7 And sBottom = "StdStileTopRail7" Then
            dtoprailprice2 = 0 'TFS#3434
            dLockstilePrice = 0 'TFS#3434

            If (bStdLeftStileTopRail7 Or bStrippedStile Or bStdStileTopRail3 And sMatl = "Extruded") AndAlso dMatchingRail > dLockstilePrice Then
                dLockstilePrice = 0
            End If
        End If

        ' The right-stile prices are worked out as on the left. The rate is per foot of the
        ' rounded stile length; the laminate feet are rounded with 0.5 and never fall below 2 on
        ' Extruded units.
        If sBottom.contains("Stile") Then
            dRStileRateLength = MathHelpers.Round(dRStileRateLength, 2, GeneralMath.RoundDirection.vsaRound)
            dRSRL = dRStileRateLength / 12
            dRSRLLaminate = dRSRL

            If sMatl = "Extruded" Then
                dRSRLLaminate = MathHelpers.Round(dRSRLLaminate, 0.5, GeneralMath.RoundDirection.vsaRound)
                If dRSRLLaminate < 2 Then dRSRLLaminate = 2
            End If

            ' The standard 3 and 7 rows skip table 175, and so does WideStiles6Both in the
            ' bIsVistaLuxeOLFL case. Names containing Std or Special, and WideStiles6Both,
            ' WideStiles6and12, WideStiles4 and Stiles258deduct, keep a flat rate.
            If Not (sBottom = "WideStiles6Both" And bIsVistaLuxeOLFL = True) And Not sBottom = "StdStileTopRail3" And Not sBottom = "StdStileTopRail7" Then
                dTotalRSLSPrice = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                If Not sBottom.contains("Std") And Not sBottom.contains("Special") And Not sBottom = "WideStiles6Both" And Not sBottom = "WideStiles6and12" And Not sBottom = "WideStiles4" And sBottom <> "Stiles258deduct" Then
                    dTotalRSLSPrice *= dRSRL
                End If
            End If

            If sMatl = "Extruded" AndAlso sBottom <> "" Then
                ' Any name containing WideStiles6, and the standard 3 and 7 rows, reads a flat
                ' table 176 price into dMatchingRail. Only the plain WideStiles6 name is renamed
                ' Stiles6 for dMatchingStile. WideStiles6Both and WideStiles6and12 read their own
                ' rows flat, because neither name contains 7 or 4.
                If sBottom.contains("WideStiles6") Or sBottom = "StdStileTopRail3" Or sBottom = "StdStileTopRail7" Then
                    dMatchingRail = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                End If

                If sBottom = "WideStiles6" Then sBottom = "Stiles6" 'TFS#3258

                If sBottom <> "StdStileTopRail3" And sBottom <> "StdStileTopRail7" Then
                    dMatchingStile = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)

                    If sBottom.contains("7") Or sBottom.contains("4") Or sBottom = "Stiles6" Or sBottom = "Stiles258deduct" Then 'TFS#3703
                        dMatchingStile = dMatchingStile * dRSRLLaminate 'TFS#3268
                    End If
                End If
            End If
            'TFS#3855
            dTotalRSLSPrice = MathHelpers.Round(dTotalRSLSPrice, 1, GeneralMath.RoundDirection.vsaRound)
            dMatchingRail = MathHelpers.Round(dMatchingRail, 1, GeneralMath.RoundDirection.vsaRound)
            dMatchingStile = MathHelpers.Round(dMatchingStile, 1, GeneralMath.RoundDirection.vsaRound)
        End If

        ' Everything from here to the back-to-back decision prices the panel layout. It runs only
        ' when the door type is not Full Lite. On Full Lite doors the intermediate, wood panel,
        ' sash infill, lock rail location and template prices all stay zero, and
        ' bEntryDoorCustomLockRailLocation keeps its unit value.
        If sDoorType <> "Full Lite" Then
            'Intermediate stile 1
            bIsvolRail1 = False
            ' Each intermediate stile and rail section starts with sBottom reset, so the CrossRail
            ' test after it only fires when that section chose a name.
            sBottom = " "
            For Each oRow As Window In CommonConstants.FindSubUnits(oSlabSU, "Row 1")
                For Each oStile As Window In CommonConstants.FindSubUnits(oSlabSU, "Intermediate Stile 1")
                    For Each subdimension As Dimension In oStile.Dimensions
                        If subdimension.DisplayName = "Intermediate Stile Width" Then 'TFS#3825
                            dPFStileWidth1 = subdimension.Value
                            If Not subdimension.DisplayName.Contains("Standard") Then
                                bIsvolRail1 = True
                            End If
                        ElseIf subdimension.DisplayName = "Intermediate Stile Length" Then 'TFS#3825
                            dPFsLength1 = subdimension.Value
                        End If
                    Next
                Next
            Next

            ' Wood stile widths fall into 2.5, 4.5 and 6.5 inch steps. A wider stile gets no name
            ' and no price. On Extruded units the width is ignored and the single CrossRail row is
            ' used.
            If bIsvolRail1 = True Then
                sBottom = " "
                If sMatl <> "Extruded" Then
                    If dPFStileWidth1 <= 2.5 Then
                        sBottom = "CrossRail2"
                    ElseIf dPFStileWidth1 <= 4.5 Then
                        sBottom = "CrossRail4"
                    ElseIf dPFStileWidth1 <= 6.5 Then
                        sBottom = "CrossRail6"
                    End If
                Else
                    'TFS#6117
                    sBottom = "CrossRail"
                End If
            End If

            ' Wood prices are per foot of the rounded length. A 24-inch stile at rate 8 costs 8 ×
            ' 2 = 16. Extruded units add a flat table 176 price.
            If sBottom.contains("CrossRail") Then
                If sMatl <> "Extruded" Then
                    dPFsLength1 = MathHelpers.Round(dPFsLength1, 2, GeneralMath.RoundDirection.vsaRound)
                    dvolpfsNf = dPFsLength1 / 12
                    dPFStopLengthPrice1 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    dPFStopLengthPrice1 = dPFStopLengthPrice1 * dvolpfsNf
                Else
                    dPFStopLengthPrice1 = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                End If
            End If

            'Row 1 wood panels
            bIsWoodPanel1 = False
            ' bIsWoodPanel1 is set by any Wood Panel match. bIsWoodPanel2 is set when the Column 2
            ' search and the Wood Panel search both return a match. The second flag selects the
            ' double-panel row on Extruded units and doubles the crossbuck and flat panel rates
            ' for row 1.
            bIsWoodPanel2 = False
            For Each oRow As Window In CommonConstants.FindSubUnits(oSlabSU, "Row 1")
                For Each oPanel As Window In CommonConstants.FindSubUnits(oSlabSU, "Wood Panel")
                    bIsWoodPanel1 = True
                    For Each subdimension4 As Dimension In oPanel.Dimensions
                        If subdimension4.DisplayName = "Wood Panel Width" Then
                            dWoodPanelWidth1 = subdimension4.Value
                            bIsWoodPanel1 = True
                        ElseIf subdimension4.DisplayName = "Wood Panel Height" Then
                            dWoodPanelHeight1 = subdimension4.Value
                        End If
                    Next
                Next
            Next

            For Each oRow As Window In CommonConstants.FindSubUnits(oSlabSU, "Row 1")
                For Each oColumn As Window In CommonConstants.FindSubUnits(oSlabSU, "Column 2")
                    For Each oPanel As Window In CommonConstants.FindSubUnits(oSlabSU, "Wood Panel")
                        bIsWoodPanel2 = True
                        For Each subdimension4 As Dimension In oPanel.Dimensions
                            'TFS#3999 - removed extraneous checks for the old backend value "Size X"
                            If subdimension4.DisplayName = "Wood Panel Width" Or subdimension4.DisplayName = "Container Width" Then
                                dWoodPanelWidth = subdimension4.Value
                                bIsWoodPanel2 = True
                            ElseIf subdimension4.DisplayName = "Wood Panel Height" Or subdimension4.DisplayName = "Container Height" Then
                                dWoodPanelHeight = subdimension4.Value
                            End If
                        Next
                    Next
                Next
            Next

            ' Extruded Full Panel doors are priced as having a row-1 panel even when no Wood Panel
            ' sub-unit is found.
            If sDoorType = "Full Panel" And sMatl = "Extruded" Then
                bIsWoodPanel1 = True
            End If

            ' On Extruded units, a door that is not custom size but has a custom lock rail
            ' location always uses SinglePanel. Otherwise a second-column panel selects
            ' DoublePanel. bDoublePanel set here carries into rows 2 to 4, whose own single or
            ' double choice tests it first.
            If bIsWoodPanel1 AndAlso sMatl = "Extruded" Then
                If Not bDoorCustomSize And bEntryDoorCustomLockRailLocation Then
                    sBottom = "SinglePanel"
                ElseIf Not bIsWoodPanel2 Then
                    sBottom = "SinglePanel"
                Else
                    sBottom = "DoublePanel"
                End If
                dWoodPanelPrice1 = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                If bIsWoodPanel2 AndAlso sMatl = "Extruded" Then
                    sBottom = "DoublePanel"
                    bDoublePanel = True
                    dWoodPanelPrice1x = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                End If
            End If

            ' Each wood panel's Wood Panel Type answer is read. A single Flat Panel answer is
            ' enough to set bIsFlatPanel, which then adds the FlatPanel rate for every row that
            ' has a panel.
            For Each oRow As Window In CommonConstants.FindSubUnits(oSlabSU, "Row 1")
                For Each SubUnit3 As Window In CommonConstants.FindSubUnits(oSlabSU, "Wood Panel")
                    'TFS#3308
                    sPartialLiteCalculate = CSSharedFunctions.GetQuestionCurrentBackEndValue(SubUnit3, "Intermediate Stiles and Panels", "Panel Configuration")
                    sInset = CSSharedFunctions.GetQuestionCurrentBackEndValue(SubUnit3, "Intermediate Stiles and Panels", "Wood Panel Type") 'TFS#4497 inset and sash vs raised panel
                    sPartialLiteCalculateGV = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Panel Groove")
                    bIsBackToBackPanel = False 'TFS#3426
                    If sInset = "Flat Panel" Then
                        bIsFlatPanel = True 'TFS 5907
                    End If
                Next
            Next

            sBottom = ""
            ' A crossbuck in the table "209" size code adds the CrossBuck rate from table 175. The
            ' rate is doubled when a second-column panel exists.
            If bIsCrossBuck Or sNomSizeCode.Contains("Cross Buck") Then
                sBottom = "CrossBuck"
            ElseIf bIsVerticalGroove Then
                sBottom = "VGroove"
            End If

            If sBottom <> "" Then
                dModifiableRailCost = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                If bIsWoodPanel2 Then ' Multiply by 2 if the second column has a wood panel
                    dModifiableRailCost *= 2
                End If
            End If

            ' The FlatPanel rate is flat per row, and doubled for a second-column panel. Example:
            ' a rate of 25 on a two-column row adds 50.
            If bIsFlatPanel Then
                sBottom = "FlatPanel"
                dFlatPanelPrice = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                If bIsWoodPanel2 Then ' Multiply by 2 if the second column has a wood panel
                    dFlatPanelPrice *= 2
                End If
            End If

            'TFS 6680 bug location 1 of 1
            bFRailExists = False
            ' The last Overall Intermediate Rail Width read sets dPFRailWidth1. The Extruded
            ' entry-door block later reuses this width to test for a custom lock rail location.
            For Each oSubUnit As Window In CommonConstants.FindSubUnits(oSlabSU, "Intermediate Rail 1")
                For Each subdimension As Dimension In oSubUnit.Dimensions
                    If subdimension.DisplayName = "Overall Intermediate Rail Width" Then
                        dPFRailWidth1 = subdimension.Value
                        bFRailExists = True
                    ElseIf subdimension.DisplayName = "Intermediate Rail Length" Then
                        dPFRailLength1 = subdimension.Value
                    End If
                Next
            Next

            ' Wood rail widths fall into five steps up to 11 inches. A 5-inch rail 30 inches long
            ' at rate 6 costs 6 × 2.5 = 15. A rail wider than 11 inches gets no name and no price.
            If bFRailExists = True Then
                sBottom = " "
                If sMatl <> "Extruded" Then
                    If dPFRailWidth1 <= 2.5 Then
                        '2x Crossrail
                        sBottom = "CrossRail2"
                    ElseIf dPFRailWidth1 <= 4.5 Then
                        '3.5x Crossrail
                        sBottom = "CrossRail4"
                    ElseIf dPFRailWidth1 <= 6.5 Then
                        '5.625 Crossrail
                        sBottom = "CrossRail6"
                    ElseIf dPFRailWidth1 <= 8 Then 'TFS#3690
                        '7.625/5.625 Crossrail
                        sBottom = "CrossRail8"
                    ElseIf dPFRailWidth1 <= 11 Then 'TFS#3690
                        sBottom = "CrossRail11"
                    End If
                Else
                    'TFS#6117
                    sBottom = "CrossRail"
                End If

                If sBottom.contains("CrossRail") Then
                    If sMatl <> "Extruded" Then
                        dPFRailLength1 = MathHelpers.Round(dPFRailLength1, 2, GeneralMath.RoundDirection.vsaRound)
                        dPFrl = dPFRailLength1 / 12
                        dPFRailPrice1 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                        dPFRailPrice1 = dPFRailPrice1 * dPFrl
                    Else
                        dPFRailPrice1 = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID) 'TFS#6117
                        ' Extruded rails always add a flat CrossRail price and a CrossRailBase
                        ' price. A rail wider than 4.625 inches also adds CrossRail8, or
                        ' CrossRail8Sdlt on sidelites, into dPFRailPrice1x.
                        If dPFRailWidth1 > 4.625 Then
                            If sStyle <> "Sidelite" Then
                                sBottom = "CrossRail8"
                            Else
                                sBottom = "CrossRail8Sdlt"
                            End If
                            dPFRailPrice1x = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID) 'TFS#3690
                        End If
                        sBottom = "CrossRailBase"
                        dPFRailPrice1Base = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                    End If
                    ' On Wood units the extra and base prices stay zero, so this sum is just the
                    ' per-foot rail price.
                    dPFRailPrice1 = dPFRailPrice1 + dPFRailPrice1x + dPFRailPrice1Base
                End If
            End If

            'Non-Full-Lite CrossRail2
            bIsvolRail2 = False
            sBottom = " "
            For Each oOpening As Window In CommonConstants.FindSubUnits(oSlabSU, "Opening")
                For Each oRow As Window In CommonConstants.FindSubUnits(oSlabSU, "Row 2")
                    For Each oStile As Window In CommonConstants.FindSubUnits(oSlabSU, "Intermediate Stile 2")
                        For Each subdimension As Dimension In oStile.Dimensions
                            If subdimension.DisplayName = "Intermediate Stile Width" Then
                                dPFStileWidth2 = subdimension.Value
                                bIsvolRail2 = True
                            ElseIf subdimension.DisplayName = "Intermediate Stile Length" Then
                                dPFsLength2 = subdimension.Value
                            End If
                        Next
                    Next
                Next
            Next

            ' The second intermediate stile is priced only for the listed two-column door types.
            ' It always uses the per-foot table 175 rate, whatever the material.
            If bIsvolRail2 And (sDoorType = "6 Panels" Or sDoorType = "8 Panels" Or sDoorType = "2 Lites Over 2 Panels" Or sDoorType.Contains("Over 2 Panels") Or sDoorType.Contains("2 Panels Over")) Then
                sBottom = " "
                If dPFStileWidth2 <= 2.5 Then
                    sBottom = "CrossRail2"
                ElseIf dPFStileWidth2 <= 4.5 Then
                    sBottom = "CrossRail4"
                ElseIf dPFStileWidth2 <= 6.5 Then
                    sBottom = "CrossRail6"
                End If

                If sBottom.contains("CrossRail") Then
                    dPFsLength2 = MathHelpers.Round(dPFsLength2, 2, GeneralMath.RoundDirection.vsaRound)
                    dvolpfsNf2 = dPFsLength2 / 12
                    dPFStopLengthPrice2 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    dPFStopLengthPrice2 = dPFStopLengthPrice2 * dvolpfsNf2
                End If
            End If

            'Row 2 wood panels
            bIsWoodPanel1a = False
            bWoodPanel7a = False 'TFS#3347

            ' Row 2 panels are read only for these door types. For every type except 1 Panel Over
            ' 2 Panels, a Column 2 panel sets bWoodPanel7a and overwrites dWoodPanelHeight2.
            ' bWoodPanel7a selects the second-column price and the doubled costs below.
            If sDoorType = "6 Panels" Or sDoorType = "8 Panels" Or sDoorType = "2 Panels Over 2 Panels" Or sDoorType = "1 Panel Over 1 Panel" Or sDoorType = "1 Panel Over 2 Panels" Then
                For Each oRow As Window In CommonConstants.FindSubUnits(oSlabSU, "Row 2")
                    For Each oPanel As Window In CommonConstants.FindSubUnits(oSlabSU, "Wood Panel")
                        For Each subdimension4 As Dimension In oPanel.Dimensions
                            If subdimension4.DisplayName = "Wood Panel Width" Then
                                dWoodPanelWidth1 = subdimension4.Value
                                bIsWoodPanel1a = True
                            ElseIf subdimension4.DisplayName = "Wood Panel Height" Then
                                dWoodPanelHeight2 = subdimension4.Value
                            End If
                        Next
                    Next

                    If sDoorType <> "1 Panel Over 2 Panels" Then
                        'TFS#3347
                        For Each oColumn As Window In CommonConstants.FindSubUnits(oSlabSU, "Column 2")
                            For Each oPanel As Window In CommonConstants.FindSubUnits(oSlabSU, "Wood Panel")
                                For Each subDimension4 As Dimension In oPanel.Dimensions
                                    If subDimension4.DisplayName = "Wood Panel Width" Then
                                        dWoodPanelWidth = subDimension4.Value
                                        bWoodPanel7a = True
                                    ElseIf subDimension4.DisplayName = "Wood Panel Height" Then 'TFS#4549
                                        dWoodPanelHeight2 = subDimension4.Value
                                    End If
                                Next
                            Next
                        Next
                    End If
                Next
            End If

            If bIsWoodPanel1a Then
                If sMatl = "Wood" Then
                    ' If either side is zero or negative, the area keeps its earlier value, which
                    ' is zero on first use. The panel then falls into the one-square-foot tier.
                    If dWoodPanelWidth1 > 0 And dWoodPanelHeight2 > 0 Then
                        dWoodPanelAreaSqft = dWoodPanelWidth1 * dWoodPanelHeight2 / 144
                    End If

                    ' Wood panel tiers depend on the narrow side. When either side is 12.25 in
                    ' or less: up to 1 sq ft is PanelSQFT1, up to 3 sq ft is PanelSQFT3, and
                    ' over 3 sq ft is PanelSQFT999. When both sides are wider: up to 3 sq ft
                    ' is XLamiPanelSQFT, and over 3 sq ft is XLamiPanelSQFT999. Examples: 12 x
                    ' 30 in is 2.5 sq ft, PanelSQFT3; 14 x 14 in is about 1.36 sq ft,
                    ' XLamiPanelSQFT.
                    If dWoodPanelWidth1 <= 12.25 Or dWoodPanelHeight2 <= 12.25 Then
                        If dWoodPanelAreaSqft <= 1 Then 'TFS#3818
                            sBottom = "PanelSQFT1"
                            dWoodPanelPrice2 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                        ElseIf dWoodPanelAreaSqft <= 3 Then 'TFS#3818
                            sBottom = "PanelSQFT3"
                            dWoodPanelPrice2 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                        ElseIf dWoodPanelAreaSqft > 3 Then 'TFS#3818
                            sBottom = "PanelSQFT999"
                            dWoodPanelPrice2 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                            dWoodPanelPrice2 *= dWoodPanelAreaSqft 'TFS#3555
                            dWoodPanelPrice2 = MathHelpers.Round(dWoodPanelPrice2, 1, GeneralMath.RoundDirection.vsaRound) 'TFS#6102
                        End If
                    ElseIf dWoodPanelAreaSqft <= 3 Then 'TFS#3347
                        sBottom = "XLamiPanelSQFT"
                        dWoodPanelPrice2 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    ElseIf dWoodPanelAreaSqft > 3 Then 'TFS#3347
                        sBottom = "XLamiPanelSQFT999"
                        dWoodPanelPrice2 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                        dWoodPanelPrice2 *= dWoodPanelAreaSqft 'TFS#3555
                        dWoodPanelPrice2 = MathHelpers.Round(dWoodPanelPrice2, 1, GeneralMath.RoundDirection.vsaRound) 'TFS#6102
                    End If
                ElseIf sMatl = "Extruded" Then
                    ' On Extruded units, rows 2 to 4 follow the row 1 choice: once bDoublePanel
                    ' has been set by row 1, DoublePanel is used, and the second-column price is
                    ' read only when both bWoodPanel7a and bDoublePanel hold.
                    If Not bDoorCustomSize And bEntryDoorCustomLockRailLocation And Not bDoublePanel Then
                        sBottom = "SinglePanel"
                    ElseIf Not bWoodPanel7a And Not bDoublePanel Then
                        sBottom = "SinglePanel"
                    ElseIf bDoublePanel Then
                        sBottom = "DoublePanel"
                        bDoublePanel = True
                    End If
                    dWoodPanelPrice2 = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)

                    If bWoodPanel7a AndAlso (sMatl = "Extruded" And bDoublePanel) Then
                        sBottom = "DoublePanel"
                        dWoodPanelPrice2x = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                    End If
                End If
            End If

            ' The second-column Wood panel is priced with the same tiers as the first panel, using
            ' the rounded width and height. For example, 14 by 30 inches is about 2.92 square feet
            ' and reads the flat XLamiPanelSQFT rate.
            If bWoodPanel7a AndAlso sMatl = "Wood" Then
                dWoodPanelWidth = MathHelpers.Round(dWoodPanelWidth, 2, GeneralMath.RoundDirection.vsaRound)
                dWoodPanelHeight2 = MathHelpers.Round(dWoodPanelHeight2, 2, GeneralMath.RoundDirection.vsaRound)

                If sMatl = "Wood" Then
                    If dWoodPanelWidth > 0 And dWoodPanelHeight2 > 0 Then
                        dWoodPanelAreaSqft1 = dWoodPanelWidth * dWoodPanelHeight2 / 144
                    End If

                    If dWoodPanelWidth <= 12.25 Or dWoodPanelHeight2 <= 12.25 Then
                        If dWoodPanelAreaSqft1 <= 1 Then 'TFS#3818
                            sBottom = "PanelSQFT1"
                            dWoodPanelPrice2x = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                        ElseIf dWoodPanelAreaSqft1 <= 3 Then 'TFS#3818
                            sBottom = "PanelSQFT3"
                            dWoodPanelPrice2x = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                        ElseIf dWoodPanelAreaSqft1 > 3 Then 'TFS#3818
                            sBottom = "PanelSQFT999"
                            dWoodPanelPrice2x = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                            dWoodPanelPrice2x *= dWoodPanelAreaSqft1 'TFS#3555
                            dWoodPanelPrice2x = MathHelpers.Round(dWoodPanelPrice2x, 1, GeneralMath.RoundDirection.vsaRound) 'TFS#6102
                        End If
                    ElseIf dWoodPanelAreaSqft1 <= 3 Then 'TFS#3347
                        sBottom = "XLamiPanelSQFT"
                        dWoodPanelPrice2x = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    ElseIf dWoodPanelAreaSqft1 > 3 Then 'TFS#3347
                        sBottom = "XLamiPanelSQFT999"
                        dWoodPanelPrice2x = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                        dWoodPanelPrice2x *= dWoodPanelAreaSqft1 'TFS#3555
                        dWoodPanelPrice2x = MathHelpers.Round(dWoodPanelPrice2x, 1, GeneralMath.RoundDirection.vsaRound) 'TFS#6102
                    End If
                End If
            End If

            ' Row 2's crossbuck and flat panel costs depend on bIsWoodPanel1a and double when
            ' bWoodPanel7a is set. The crossbuck test here reads the door type name rather than
            ' the size code.
            If bIsWoodPanel1a Then
                sBottom = ""
                If bIsCrossBuck Or sDoorType.Contains("Cross Buck") Then
                    sBottom = "CrossBuck"
                ElseIf bIsVerticalGroove Then
                    sBottom = "VGroove"
                End If

                If sBottom <> "" Then
                    dModifiableRailCost2 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    If bWoodPanel7a Then ' Multiply by 2 if the second column has a wood panel
                        dModifiableRailCost2 *= 2
                    End If
                End If

                If bIsFlatPanel Then
                    sBottom = "FlatPanel"
                    dFlatPanelPrice2 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID) 'TFS 6094
                    If bWoodPanel7a Then ' Multiply by 2 if the second column has a wood panel
                        dFlatPanelPrice2 *= 2
                    End If
                End If
            End If

            'TFS 6680 bug location 2 of 3 50/50 Center Rail
            bPFVert1 = False
            ' The last Overall Intermediate Rail Width found sets dPFRailWidth2 and marks the rail
            ' as present. Rail Length is read from the same sub-units.
            For Each oPFSubUnit As Window In CommonConstants.FindSubUnits(oSlabSU, "Intermediate Rail 2")
                For Each subdimension As Dimension In oPFSubUnit.Dimensions
                    If subdimension.DisplayName = "Overall Intermediate Rail Width" Then
                        dPFRailWidth2 = subdimension.Value
                        bPFVert1 = True
                    ElseIf subdimension.DisplayName = "Intermediate Rail Length" Then
                        dPFRailLength2 = subdimension.Value
                    End If
                Next
            Next

            If bPFVert1 = True Then
                sBottom = " "
                'TFS#3690
                If dPFRailWidth2 <= 2.5 Then
                    sBottom = "CrossRail2"
                ElseIf dPFRailWidth2 <= 4.5 Then
                    sBottom = "CrossRail4"
                ElseIf dPFRailWidth2 <= 6.5 Then
                    sBottom = "CrossRail6"
                ElseIf dPFRailWidth2 <= 8 Then 'TFS#3690
                    sBottom = "CrossRail8"
                ElseIf dPFRailWidth2 <= 11 Then 'TFS#3690
                    sBottom = "CrossRail11"
                End If

                ' Both materials pass through the width steps first, so a rail wider than 11
                ' inches gets no price on either. Within range, Extruded units swap the name for
                ' the flat CrossRail row from table 176. Wood units pay per foot, so a 36-inch
                ' rail at rate 5 costs 15.
                If sBottom.contains("CrossRail") Then
                    dPFRailLength2 = MathHelpers.Round(dPFRailLength2, 2, GeneralMath.RoundDirection.vsaRound)
                    dPFrl2 = dPFRailLength2 / 12
                    If sMatl <> "Extruded" Then
                        dPFRailPrice2 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                        dPFRailPrice2 = dPFRailPrice2 * dPFrl2
                    Else
                        'TFS#6117
                        sBottom = "CrossRail"
                        dPFRailPrice2 = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                    End If
                End If
            End If

            'Full-Lite CrossRail2
            bIsvolRail3 = False
            sBottom = " "
            For Each oRow As Window In CommonConstants.FindSubUnits(oSlabSU, "Row 3")
                For Each oStile As Window In CommonConstants.FindSubUnits(oSlabSU, "Intermediate Stile 3")
                    For Each subdimension As Dimension In oStile.Dimensions
                        If subdimension.DisplayName = "Intermediate Stile Width" Then
                            dPFStileWidth3 = subdimension.Value
                            If Not subdimension.DisplayName.Contains("Standard") Then
                                bIsvolRail3 = True
                            End If
                        ElseIf subdimension.DisplayName = "Intermediate Stile Length" Then
                            dPFsLength3 = subdimension.Value
                        End If
                    Next
                Next
            Next

            ' The third intermediate stile uses the same three width steps and per-foot table 175
            ' rate as stile 2, but is not limited to particular door types.
            If bIsvolRail3 = True Then
                sBottom = " "
                If dPFStileWidth3 <= 2.5 Then
                    sBottom = "CrossRail2"
                ElseIf dPFStileWidth3 <= 4.5 Then
                    sBottom = "CrossRail4"
                ElseIf dPFStileWidth3 <= 6.5 Then
                    sBottom = "CrossRail6"
                End If

                If sBottom.contains("CrossRail") Then
                    dPFsLength3 = MathHelpers.Round(dPFsLength3, 2, GeneralMath.RoundDirection.vsaRound)
                    dvolpfsNf3 = dPFsLength3 / 12
                    dPFStopLengthPrice3 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    dPFStopLengthPrice3 = dPFStopLengthPrice3 * dvolpfsNf3
                End If
            End If

            'Row 3 wood panels
            bWoodPanel5 = False
            bIsWoodPanel2a = False

            ' Row 3 reads the Column 1 panel into bWoodPanel5 and the Column 2 panel into
            ' bIsWoodPanel2a. Both write the same height variable, so the height read last is the
            ' one the area steps below use.
            For Each oOpening As Window In CommonConstants.FindSubUnits(oSlabSU, "Opening")
                For Each oRow As Window In CommonConstants.FindSubUnits(oSlabSU, "Row 3")
                    'TFS#3347
                    For Each oColumn As Window In CommonConstants.FindSubUnits(oSlabSU, "Column 1")
                        For Each subUnit5 As Window In CommonConstants.FindSubUnits(oSlabSU, "Wood Panel")
                            For Each subdimension5 As Dimension In subUnit5.Dimensions
                                If subdimension5.DisplayName = "Wood Panel Width" Then
                                    dWoodPanelWidth1 = subdimension5.Value
                                    bWoodPanel5 = True
                                ElseIf subdimension5.DisplayName = "Wood Panel Height" Then
                                    dWoodPanelHeight3 = subdimension5.Value
                                End If
                            Next
                        Next
                    Next

                    For Each oColumn As Window In CommonConstants.FindSubUnits(oSlabSU, "Column 2")
                        For Each subUnit5 As Window In CommonConstants.FindSubUnits(oSlabSU, "Wood Panel")
                            For Each subdimension5 As Dimension In subUnit5.Dimensions
                                If subdimension5.DisplayName = "Wood Panel Width" Then
                                    dWoodPanelWidth1 = subdimension5.Value
                                    bIsWoodPanel2a = True
                                ElseIf subdimension5.DisplayName = "Wood Panel Height" Then
                                    dWoodPanelHeight3 = subdimension5.Value
                                End If
                            Next
                        Next
                    Next
                Next
            Next

            ' The first row-3 panel is priced like row 2. A 12 by 20 inch Wood panel is about 1.67
            ' square feet; it has a side of 12.25 inches or less, so it reads the flat PanelSQFT3
            ' rate.
            If bWoodPanel5 Then
                If sMatl = "Wood" Then
                    dWoodPanelHeight3 = MathHelpers.Round(dWoodPanelHeight3, 2, GeneralMath.RoundDirection.vsaRound)
                    If dWoodPanelWidth1 > 0 And dWoodPanelHeight3 > 0 Then
                        dWoodPanelAreaSqft2 = dWoodPanelWidth1 * dWoodPanelHeight3 / 144
                    End If

                    If dWoodPanelWidth1 <= 12.25 Or dWoodPanelHeight3 <= 12.25 Then
                        If dWoodPanelAreaSqft2 <= 1 Then 'TFS#3818
                            sBottom = "PanelSQFT1"
                            dWoodPanelPrice3 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                        ElseIf dWoodPanelAreaSqft2 <= 3 Then 'TFS#3818
                            sBottom = "PanelSQFT3"
                            dWoodPanelPrice3 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                        ElseIf dWoodPanelAreaSqft2 > 3 Then 'TFS#3818
                            sBottom = "PanelSQFT999"
                            dWoodPanelPrice3 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                            dWoodPanelPrice3 *= dWoodPanelAreaSqft2 'TFS#3555
                            dWoodPanelPrice3 = MathHelpers.Round(dWoodPanelPrice3, 1, GeneralMath.RoundDirection.vsaRound) 'TFS#6102
                        End If
                    ElseIf dWoodPanelAreaSqft2 <= 3 Then 'TFS#3347
                        sBottom = "XLamiPanelSQFT"
                        dWoodPanelPrice3 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    ElseIf dWoodPanelAreaSqft2 > 3 Then 'TFS#3347
                        sBottom = "XLamiPanelSQFT999"
                        dWoodPanelPrice3 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                        dWoodPanelPrice3 *= dWoodPanelAreaSqft2 'TFS#3555
                        dWoodPanelPrice3 = MathHelpers.Round(dWoodPanelPrice3, 1, GeneralMath.RoundDirection.vsaRound) 'TFS#6102
                    End If
                ElseIf sMatl = "Extruded" Then
                    If Not bDoorCustomSize And bEntryDoorCustomLockRailLocation And Not bDoublePanel Then
                        sBottom = "SinglePanel"
                    ElseIf Not bIsWoodPanel2a And Not bDoublePanel Then
                        sBottom = "SinglePanel"
                    ElseIf bDoublePanel Then
                        sBottom = "DoublePanel"
                        bDoublePanel = True
                    End If
                    dWoodPanelPrice3 = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)

                    If bIsWoodPanel2a AndAlso (sMatl = "Extruded" And bDoublePanel) Then
                        sBottom = "DoublePanel"
                        dWoodPanelPrice3x = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                    End If
                End If
            End If

            ' The second row-3 panel area uses dWoodPanelWidth, the width carried over from the
            ' Column 2 reads in rows 1 and 2, together with the row-3 height.
            If bIsWoodPanel2a AndAlso sMatl = "Wood" Then
                dWoodPanelWidth = MathHelpers.Round(dWoodPanelWidth, 2, GeneralMath.RoundDirection.vsaRound)
                dWoodPanelHeight3 = MathHelpers.Round(dWoodPanelHeight3, 2, GeneralMath.RoundDirection.vsaRound)
                If dWoodPanelWidth > 0 And dWoodPanelHeight3 > 0 Then
                    dWoodPanelAreaSqft3 = dWoodPanelWidth * dWoodPanelHeight3 / 144
                End If

                If dWoodPanelWidth <= 12.25 Or dWoodPanelHeight3 <= 12.25 Then
                    If dWoodPanelAreaSqft3 <= 1 Then 'TFS#3818
                        sBottom = "PanelSQFT1"
                        dWoodPanelPrice3x = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    ElseIf dWoodPanelAreaSqft3 <= 3 Then 'TFS#3818
                        sBottom = "PanelSQFT3"
                        dWoodPanelPrice3x = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    ElseIf dWoodPanelAreaSqft3 > 3 Then 'TFS#3818
                        sBottom = "PanelSQFT999"
                        dWoodPanelPrice3x = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                        dWoodPanelPrice3x *= dWoodPanelAreaSqft3 'TFS#3555
                        dWoodPanelPrice3x = MathHelpers.Round(dWoodPanelPrice3x, 1, GeneralMath.RoundDirection.vsaRound) 'TFS#6102
                    End If
                ElseIf dWoodPanelAreaSqft3 <= 3 Then 'TFS#3347
                    sBottom = "XLamiPanelSQFT"
                    dWoodPanelPrice3x = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                ElseIf dWoodPanelAreaSqft3 > 3 Then 'TFS#3347
                    sBottom = "XLamiPanelSQFT999"
                    dWoodPanelPrice3x = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    dWoodPanelPrice3x *= dWoodPanelAreaSqft3 'TFS#3555
                    dWoodPanelPrice3x = MathHelpers.Round(dWoodPanelPrice3x, 1, GeneralMath.RoundDirection.vsaRound) 'TFS#6102
                End If
            End If

            ' Row 3's crossbuck and flat panel rates double when a second-column panel was found
            ' in this row.
            If bWoodPanel5 Then
                'TFS#4549
                sBottom = ""
                If bIsCrossBuck Or sNomSizeCode.Contains("Cross Buck") Then
                    sBottom = "CrossBuck"
                ElseIf bIsVerticalGroove Then
                    sBottom = "VGroove"
                End If

                If sBottom <> "" Then
                    dModifiableRailCost3 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    If bIsWoodPanel2a Then ' Multiply by 2 if the second column has a wood panel
                        dModifiableRailCost3 *= 2
                    End If
                End If

                If bIsFlatPanel Then
                    sBottom = "FlatPanel"
                    dFlatPanelPrice3 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    If bIsWoodPanel2a Then ' Multiply by 2 if the second column has a wood panel
                        dFlatPanelPrice3 *= 2
                    End If
                End If
            End If

            'Intermediate rail 3
            bIsvolRail4 = False
            ' The third intermediate rail uses the same five width steps as rail 2. Within range,
            ' Extruded units swap to the flat CrossRail row, and Wood units pay per foot of the
            ' rounded length.
            For Each oRow As Window In CommonConstants.FindSubUnits(oSlabSU, "Row 3")
                For Each oRail As Window In CommonConstants.FindSubUnits(oSlabSU, "Intermediate Rail 3")
                    For Each subdimension As Dimension In oRail.Dimensions
                        If subdimension.DisplayName = "Overall Intermediate Rail Width" Then
                            dPFRailWidth3 = subdimension.Value
                            bIsvolRail4 = True
                        ElseIf subdimension.DisplayName = "Intermediate Rail Length" Then
                            dPFRailLength3 = subdimension.Value
                        End If
                    Next
                Next
            Next

            If bIsvolRail4 = True Then
                sBottom = " "
                If dPFRailWidth3 <= 2.5 Then
                    '2x Crossrail
                    sBottom = "CrossRail2"
                ElseIf dPFRailWidth3 <= 4.5 Then
                    '3.5x Crossrail
                    sBottom = "CrossRail4"
                ElseIf dPFRailWidth3 <= 6.5 Then
                    '5.625 Crossrail
                    sBottom = "CrossRail6"
                ElseIf dPFRailWidth3 <= 8 Then 'TFS#3690
                    '7.625/5.625 Crossrail
                    sBottom = "CrossRail8"
                ElseIf dPFRailWidth3 <= 11 Then 'TFS#3690
                    sBottom = "CrossRail11"
                End If

                If sBottom.contains("CrossRail") Then
                    dPFRailLength3 = MathHelpers.Round(dPFRailLength3, 2, GeneralMath.RoundDirection.vsaRound)
                    dPFrl3 = dPFRailLength3 / 12
                    If sMatl <> "Extruded" Then
                        dPFRailPrice3 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                        dPFRailPrice3 = dPFRailPrice3 * dPFrl3
                    Else
                        'TFS#6117
                        sBottom = "CrossRail"
                        dPFRailPrice3 = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                    End If
                End If
            End If

            'Intermediate stile 4
            bIsvolRail5 = False
            sBottom = " "
            For Each oRow As Window In CommonConstants.FindSubUnits(oSlabSU, "Row 4")
                For Each oStile As Window In CommonConstants.FindSubUnits(oSlabSU, "Intermediate Stile 4")
                    For Each subdimension As Dimension In oStile.Dimensions
                        If subdimension.DisplayName = "Intermediate Stile Width" Then
                            dPFStileWidth4 = subdimension.Value
                            If Not subdimension.DisplayName.Contains("Standard") Then
                                bIsvolRail5 = True
                            End If
                        ElseIf subdimension.DisplayName = "Intermediate Stile Length" Then
                            dPFsLength4 = subdimension.Value
                        End If
                    Next
                Next
            Next

            ' The fourth intermediate stile uses the same three width steps and per-foot table 175
            ' rate as the others. A 6-inch stile 18 inches long at rate 4 costs 4 × 1.5 = 6.
            If bIsvolRail5 = True Then
                sBottom = " "
                If dPFStileWidth4 <= 2.5 Then
                    sBottom = "CrossRail2"
                ElseIf dPFStileWidth4 <= 4.5 Then
                    sBottom = "CrossRail4"
                ElseIf dPFStileWidth4 <= 6.5 Then
                    sBottom = "CrossRail6"
                End If

                If sBottom.contains("CrossRail") Then
                    dPFsLength4 = MathHelpers.Round(dPFsLength4, 2, GeneralMath.RoundDirection.vsaRound)
                    dvolpfsNf4 = dPFsLength4 / 12
                    dPFStopLengthPrice4 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    dPFStopLengthPrice4 = dPFStopLengthPrice4 * dvolpfsNf4
                End If
            End If

            'Row 4 wood panels
            bWoodPanel4 = False
            bIsWoodPanel3a = False
            ' Row 4 reads its Column 1 panel into bWoodPanel4. A second, unscoped Wood Panel
            ' search sets bIsWoodPanel3a whenever any panel exists.
            For Each oOpening As Window In CommonConstants.FindSubUnits(oSlabSU, "Opening")
                For Each oRow As Window In CommonConstants.FindSubUnits(oSlabSU, "Row 4")
                    For Each oColumn As Window In CommonConstants.FindSubUnits(oSlabSU, "Column 1")
                        For Each subUnit5 As Window In CommonConstants.FindSubUnits(oSlabSU, "Wood Panel")
                            For Each subdimension5 As Dimension In subUnit5.Dimensions
                                If subdimension5.DisplayName = "Wood Panel Width" Then
                                    dWoodPanelWidth1 = subdimension5.Value
                                    bWoodPanel4 = True
                                ElseIf subdimension5.DisplayName = "Wood Panel Height" Then
                                    dWoodPanelHeight4 = subdimension5.Value
                                End If
                            Next
                        Next
                    Next

                    For Each subUnit4 As Window In CommonConstants.FindSubUnits(oSlabSU, "Wood Panel")
                        For Each subdimension5 As Dimension In subUnit4.Dimensions
                            If subdimension5.DisplayName = "Wood Panel Width" Then
                                dWoodPanelWidth1 = subdimension5.Value
                                bIsWoodPanel3a = True
                            ElseIf subdimension5.DisplayName = "Wood Panel Height" Then
                                dWoodPanelHeight4 = subdimension5.Value
                            End If
                        Next
                    Next
                Next
            Next

            ' The first row-4 panel uses the same tiers as the other rows, but the narrow-side
            ' test here compares against 12 inches. Above 3 square feet, the rate is multiplied by
            ' the area: 4 square feet at rate 10 gives 40.
            If bWoodPanel4 Then
                If sMatl = "Wood" Then
                    dWoodPanelWidth1 = MathHelpers.Round(dWoodPanelWidth1, 2, GeneralMath.RoundDirection.vsaRound)
                    dWoodPanelHeight4 = MathHelpers.Round(dWoodPanelHeight4, 2, GeneralMath.RoundDirection.vsaRound)
                    If dWoodPanelWidth1 > 0 And dWoodPanelHeight4 > 0 Then
                        dWoodPanelAreaSqft4 = dWoodPanelWidth1 * dWoodPanelHeight4 / 144
                    End If

                    If dWoodPanelWidth1 <= 12 Or dWoodPanelHeight4 <= 12 Then
                        If dWoodPanelAreaSqft4 <= 1 Then 'TFS#3818
                            sBottom = "PanelSQFT1"
                            dWoodPanelPrice4 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                        ElseIf dWoodPanelAreaSqft4 <= 3 Then 'TFS#3818
                            sBottom = "PanelSQFT3"
                            dWoodPanelPrice4 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                        ElseIf dWoodPanelAreaSqft4 > 3 Then 'TFS#3818
                            sBottom = "PanelSQFT999"
                            dWoodPanelPrice4 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                            dWoodPanelPrice4 *= dWoodPanelAreaSqft4 'TFS#3555
                            dWoodPanelPrice4 = MathHelpers.Round(dWoodPanelPrice4, 1, GeneralMath.RoundDirection.vsaRound) 'TFS#6102
                        End If
                    ElseIf dWoodPanelAreaSqft4 <= 3 Then 'TFS#3347
                        sBottom = "XLamiPanelSQFT"
                        dWoodPanelPrice4 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    ElseIf dWoodPanelAreaSqft4 > 3 Then 'TFS#3347
                        sBottom = "XLamiPanelSQFT999"
                        dWoodPanelPrice4 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                        dWoodPanelPrice4 *= dWoodPanelAreaSqft4 'TFS#3555
                        dWoodPanelPrice4 = MathHelpers.Round(dWoodPanelPrice4, 1, GeneralMath.RoundDirection.vsaRound) 'TFS#6102
                    End If
                ElseIf sMatl = "Extruded" Then
                    ' The Extruded row-4 choice follows rows 2 and 3. The second-column
                    ' DoublePanel price is gated on bWoodPanel7a, the row-2 flag.
                    If Not bDoorCustomSize And bEntryDoorCustomLockRailLocation And Not bDoublePanel Then
                        sBottom = "SinglePanel"
                    ElseIf Not bIsWoodPanel3a And Not bDoublePanel Then
                        sBottom = "SinglePanel"
                    ElseIf bDoublePanel Then
                        sBottom = "DoublePanel"
                        bDoublePanel = True
                    End If
                    dWoodPanelPrice4 = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                    If bWoodPanel7a AndAlso (sMatl = "Extruded" And bDoublePanel) Then
                        sBottom = "DoublePanel" 'TFS#3678
                        dWoodPanelPrice4x = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                    End If
                End If
            End If

            ' The second row-4 panel is priced with the width carried in dWoodPanelWidth and the
            ' rounded row-4 height.
            If bIsWoodPanel3a AndAlso sMatl = "Wood" Then
                dWoodPanelHeight4 = MathHelpers.Round(dWoodPanelHeight4, 2, GeneralMath.RoundDirection.vsaRound)
                If dWoodPanelWidth > 0 And dWoodPanelHeight4 > 0 Then
                    dWoodPanelAreaSqft5 = dWoodPanelWidth * dWoodPanelHeight4 / 144
                End If

                If dWoodPanelWidth <= 12.25 Or dWoodPanelHeight4 <= 12.25 Then
                    If dWoodPanelAreaSqft5 <= 1 Then 'TFS#3818
                        sBottom = "PanelSQFT1"
                        dWoodPanelPrice4x = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    ElseIf dWoodPanelAreaSqft5 <= 3 Then 'TFS#3818
                        sBottom = "PanelSQFT3"
                        dWoodPanelPrice4x = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    ElseIf dWoodPanelAreaSqft5 > 3 Then 'TFS#3818
                        sBottom = "PanelSQFT999"
                        dWoodPanelPrice4x = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                        dWoodPanelPrice4x *= dWoodPanelAreaSqft5 'TFS#3555
                        dWoodPanelPrice4x = MathHelpers.Round(dWoodPanelPrice4x, 1, GeneralMath.RoundDirection.vsaRound) 'TFS#6102
                    End If
                ElseIf dWoodPanelAreaSqft5 <= 3 Then 'TFS#3347
                    sBottom = "XLamiPanelSQFT"
                    dWoodPanelPrice4x = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                ElseIf dWoodPanelAreaSqft5 > 3 Then 'TFS#3347
                    sBottom = "XLamiPanelSQFT999"
                    dWoodPanelPrice4x = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    dWoodPanelPrice4x *= dWoodPanelAreaSqft5 'TFS#3555
                    dWoodPanelPrice4x = MathHelpers.Round(dWoodPanelPrice4x, 1, GeneralMath.RoundDirection.vsaRound) 'TFS#6102
                End If
            End If

            ' Row 4's crossbuck cost doubles on bIsWoodPanel3a, and its flat panel cost doubles on
            ' bIsWoodPanel2a, the row-3 second-column flag.
            If bWoodPanel4 Then
                sBottom = ""
                If bIsCrossBuck Or sDoorType.Contains("Cross Buck") Then
                    sBottom = "CrossBuck"
                ElseIf bIsVerticalGroove Then
                    sBottom = "VGroove"
                End If

                If sBottom <> "" Then
                    dModifiableRailCost4 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    If bIsWoodPanel3a Then ' Multiply by 2 if the row has a second wood panel
                        dModifiableRailCost4 *= 2
                    End If
                End If

                If bIsFlatPanel Then
                    sBottom = "FlatPanel"
                    dFlatPanelPrice4 = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                    If bIsWoodPanel2a Then
                        dFlatPanelPrice4 *= 2
                    End If
                End If
            End If

            'TFS#3578: remove sash related charges for the DBS and Full Door for Sash Patio Doors
            If Not sDoorType = "Full Lite" And Not sMatl = "Extruded" Then
                ' Sash infill prices are summed into dTotalInfillFlatPanel for Wood doors that are
                ' not Full Lite. They are priced only when the slab includes a sash.
                dFlatPanelPriceGlass = 0

                'TFS#4715 SA units may be missed here for PF prices, so getting the parent window
                If CSSharedFunctions.CC_IsSubUnitIncludedSash(oSlabSU) Then
                    ' oParentWindow is replaced here by the topmost window. Every later lookup in
                    ' this call uses that window, including the size code, standard wide price,
                    ' glass, special configuration totals and frame multiplier.
                    Do While Not oParentWindow.ParentWindow Is Nothing
                        oParentWindow = oParentWindow.ParentWindow
                    Loop
                    bIsExteriorDoorRST = CSSharedFunctions.CC_IsExteriorDoor(oParentWindow)
                    bIsFoldingDoorOrWindowRST = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oParentWindow)
                    ' Sash panels are priced only for exterior doors, folding doors or windows,
                    ' and multi-slide units.
                    If (bIsExteriorDoorRST Or bIsFoldingDoorOrWindowRST Or bIsMultislide) AndAlso sDoorType <> "Full Lite" Then
                        dHalfSashAreaSqft = 0
                        SashLE = 1
                        regular = True
                        ' SashLE counts the panels already priced. On units that are not one-wide,
                        ' a panel beyond the door type's count turns regular off. For example, a
                        ' "6 Panels" door prices its first six panels. regular is never turned
                        ' back on, so every later panel is skipped too.
                        For Each SashPanel As AWindow In CommonConstants.FindSubUnits(oSlabSU, "Wood Panel")
                            If Not bOneWide Then
                                If sDoorType = "6 Panels" Then
                                    If SashLE > 6 Then
                                        regular = False
                                    End If
                                ElseIf sDoorType = "8 Panels" Then
                                    If SashLE > 8 Then
                                        regular = False
                                    End If
                                ElseIf sDoorType = "Full Panel" Or sDoorType.Contains("Cross Buck") Or sDoorType = "1 Lite Over 1 Panel" Then
                                    If SashLE > 1 Then
                                        regular = False
                                    End If
                                ElseIf sDoorType = "1 Panel Over 1 Panel" Or sDoorType = "1 Lite Over 2 Panels" Or sDoorType = "2 Lites Over 2 Panels" Then
                                    If SashLE > 2 Then
                                        regular = False
                                    End If
                                ElseIf sDoorType = "1 Panel Over 2 Panels" Then
                                    If SashLE > 3 Then
                                        regular = False
                                    End If
                                ElseIf sDoorType = "2 Panels Over 2 Panels" Then
                                    If SashLE > 4 Then
                                        regular = False
                                    End If
                                End If
                            End If
                            If regular Then
                                ' The area takes one inch off each side. A 13 by 25 inch panel
                                ' gives 12 × 24 / 144 = 2 square feet. Both sides exceed 12.25
                                ' inches, so it reads the flat XLamiPanelSQFT rate. Above 3 square
                                ' feet the rate is multiplied by the area.
                                dHalfSashAreaSqft = (SashPanel.Width - 1) * (SashPanel.Height - 1) / 144
                                If SashPanel.Width <= 12.25 Or SashPanel.Height <= 12.25 Then
                                    If dHalfSashAreaSqft <= 1 Then
                                        sBottom = "PanelSQFT1"
                                        dFlatPanelPriceGlass = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                                    ElseIf dHalfSashAreaSqft <= 3 Then
                                        sBottom = "PanelSQFT3"
                                        dFlatPanelPriceGlass = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                                    ElseIf dHalfSashAreaSqft > 3 Then
                                        sBottom = "PanelSQFT999"
                                        dFlatPanelPriceGlass = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                                        dFlatPanelPriceGlass *= dHalfSashAreaSqft
                                        dFlatPanelPriceGlass = MathHelpers.Round(dFlatPanelPriceGlass, 1, GeneralMath.RoundDirection.vsaRound)
                                    End If
                                ElseIf dHalfSashAreaSqft <= 3 Then 'TFS#3347
                                    sBottom = "XLamiPanelSQFT"
                                    dFlatPanelPriceGlass = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                                ElseIf dHalfSashAreaSqft > 3 Then 'TFS#3347
                                    sBottom = "XLamiPanelSQFT999"
                                    dFlatPanelPriceGlass = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
                                    dFlatPanelPriceGlass *= dHalfSashAreaSqft
                                    dFlatPanelPriceGlass = MathHelpers.Round(dFlatPanelPriceGlass, 1, GeneralMath.RoundDirection.vsaRound)
                                End If
                                ' Each regular panel adds its own price to the running total, and
                                ' SashLE advances only for panels that were priced.
                                dTotalInfillFlatPanel += dFlatPanelPriceGlass
                                SashLE += 1
                            End If
                        Next
                    End If
                End If
            End If

            'Entry Door CrossRail and LockRail Changes
            If sMatl = "Extruded" Then
                ' This Extruded entry-door block sets bIsEntryDoorFullPanel, which decides whether
                ' the raised panel template charge applies. It also sets the custom lock rail
                ' location flag used by the CrossRailLocationChanged charge and the panel choice.
                bIsEntryDoorFullPanel = False
                ' The last Intermediate Rail Location from Bottom of Slab value read becomes
                ' dLockRailLocation.
                For Each oOpening As Window In CommonConstants.FindSubUnits(oSlabSU, "Opening")
                    For Each oCrossRail1Unit As Window In CommonConstants.FindSubUnits(oSlabSU, "Intermediate Rail 1")
                        For Each subdimension As Dimension In oCrossRail1Unit.Dimensions
                            If subdimension.DisplayName = "Intermediate Rail Location from Bottom of Slab" Then
                                dLockRailLocation = subdimension.Value
                            End If
                        Next
                    Next
                Next

                If sDoorType = "Full Panel" Then bIsEntryDoorFullPanel = True

                If sDoorType <> "8 Panels" Then
                    ' These are exact Single comparisons. A 4.625 rail anywhere other than 30 or
                    ' 24 counts as a custom location, and so does an 8 rail anywhere other than
                    ' 40. A 4.625 rail at 36, for example, sets the flag. 8 Panels doors skip this
                    ' test.
                    If Not dLockRailLocation = 30 And Not dLockRailLocation = 24 And dPFRailWidth1 = 4.625 Then 'TFS#3428
                        bEntryDoorCustomLockRailLocation = True
                    ElseIf Not dLockRailLocation = 40 And dPFRailWidth1 = 8 Then 'TFS#3428
                        bEntryDoorCustomLockRailLocation = True
                    End If
                End If

                ' A custom width or a custom lock rail location makes the template charge apply.
                ' The lite-over-lite door types are then excluded again.
                If bDoorCustomWidth Then
                    bIsEntryDoorFullPanel = True
                ElseIf bEntryDoorCustomLockRailLocation Then
                    bIsEntryDoorFullPanel = True
                End If

                If sDoorType = "1 Lite Over 1 Lite" Or sDoorType = "1 Lite Over 1 Lite Over 1 Lite" Or sDoorType = "1 Lite Over 1 Lite Over 1 Lite Over 1 Lite" Then
                    bIsEntryDoorFullPanel = False
                End If

                ' And binds tighter than Or, so this reads (custom width And Extruded And full
                ' panel) Or (door type Full Panel And full panel).
                If bDoorCustomWidth And sMatl = "Extruded" And bIsEntryDoorFullPanel Or sDoorType = "Full Panel" And bIsEntryDoorFullPanel Then
                    dExtraFramePrice = DataAccess.LookupPricingAttr("Extruded Raised Panel Template Charge 2017", "0", sOpt, "", iPriceBookID)
                    ' Unless panel widths were modified, the template charge is divided by the
                    ' width count. A charge of 90 becomes 45 on a two-wide unit and 30 on a
                    ' three-wide unit.
                    If Not bModifyPanelWidths Then
                        If bTwoWide Then
                            dExtraFramePrice /= 2
                        ElseIf bThreeWide Then
                            dExtraFramePrice /= 3
                        End If
                    End If
                End If
            End If
        End If

        ' Back-to-back pricing is decided by rules in sequence, and a later rule can undo an
        ' earlier one. Non-Oversized units that are not folding windows qualify, and so do folding
        ' windows priced as doors or with a custom stile-and-rail. Any flagged rail or stile then
        ' turns it off.
        bBackToBack = False
        bIsBackToBack = False
        If Not sNomSize = "Oversized" And Not bIsFoldingWindow Then
            bBackToBack = True
        End If

        If bIsFoldingWindow And bIsFoldingWindowPriceAsDoor Then
            bBackToBack = True
        End If

        If bIsFoldingWindow And bCustomStileRail Then
            bBackToBack = True
        End If

        If bIsBottomRail Or bIsTopRail Or bIsLeftStile Or bIsRightStile Then
            bBackToBack = False
        End If

        ' bIsBackToBack is a separate flag. It lets Wood back-to-back doors that have a special
        ' raised panel or a custom lock rail location still price their glass.
        If bIntSashFoldingDoor And sMatl = "Wood" And sNomSize = "Oversized" Then
            bBackToBack = False
        End If

        If bIntSashFoldingDoor And sMatl = "Wood" And bBackToBack Then
            bIsBackToBack = True
        End If

        If bEntryDoorCustomLockRailLocation And sMatl = "Wood" And bBackToBack Then
            bIsBackToBack = True
        End If

        If bIntSashFoldingDoor And sMatl = "Extruded" And sNomSize = "Oversized" Then
            bBackToBack = False
        End If

        ' sNomSizeCode still holds the code read for the lock table, or a space for Oversized
        ' units. A code of "Oversized" disqualifies the unit here.
        If sNomSizeCode = "Oversized" Then
            bBackToBack = False
        End If

        ' When back-to-back still holds, the size code is read again from table "209"; otherwise
        ' it is set to "Oversized". If that lookup returns "Oversized", back-to-back is turned off
        ' as well.
        If bBackToBack Then
            sNomSizeCode = CommonConstants.PK_LookupAttribute(oParentWindow, "209", sNomSize, "-", "-") 'Get the narrow two and small boots price
        Else
            sNomSizeCode = "Oversized"
        End If

        If sNomSizeCode = "Oversized" Then
            bBackToBack = False
        End If

        If bBackToBack Then
            ' Wood back-to-back doors start from the "Full Lite" standard price in table "1775".
            ' Other door types add the combined extension and trim rate times dnomsq. With rates 3
            ' and 2 and dnomsq 13.36, that adds 5 × 13.36 = 66.8.
            If sMatl <> "Extruded" Then
                dStandardWidePrice = DataAccess.LookupPricingAttr("", "1775", sNomSize, "Full Lite", iPriceBookID)
                If sDoorType <> "Full Lite" Then
                    dCraftsmanExtSectPrice2 = oParentWindow.LookupPricingAttr(sOpt, "478", "-", "-", iPriceBookID) ' Craftsman Extension Section Rate from table 478
                    dCraftsmanExtSectPrice3 = oParentWindow.LookupPricingAttr(sOpt, "480", "-", "-", iPriceBookID) ' Craftsman Exterior Trim from table 480
                    dCraftsmanExtSectPrice2 += dCraftsmanExtSectPrice3
                    dCraftsmanExtSectPrice2 *= dnomsq
                    dCraftsmanExtSectPrice2 = MathHelpers.Round(dCraftsmanExtSectPrice2, 1, GeneralMath.RoundDirection.vsaRound)
                    dStandardWidePrice += dCraftsmanExtSectPrice2
                End If
            ElseIf sMatl = "Extruded" Then
                ' Extruded back-to-back doors take the "Full Lite" standard price from table
                ' "1776" and add nothing for the door type.
                dStandardWidePrice = DataAccess.LookupPricingAttr("", "1776", sNomSize, "Full Lite", iPriceBookID)
            End If

        ElseIf Not bBackToBack Then
            ' A door that is not back-to-back gets no standard wide price. It pays the PFStiles
            ' table 175 rate per foot of perimeter instead, so a rate of 3 on a 19.33-foot
            ' perimeter adds about 58.
            dStandardWidePrice = 0
            sBottom = "PFStiles"
            dVerticalRailPrice = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
            dVerticalRailPrice *= dframeperimeter
            dVerticalRailPrice = MathHelpers.Round(dVerticalRailPrice, 1, GeneralMath.RoundDirection.vsaRound)

            ' On Extruded units, each unmodified stile and the unmodified top rail add their slab
            ' length to a per-foot table 176 charge. A top rail with the 2 or 5/8 flag is priced
            ' separately as TopRail258.
            If sMatl = "Extruded" Then
                dPFStileLF = 0
                dPFRailLF = 0
                If Not bLeftStileModified Then
                    dPFStileLF = dSlabsHeight
                End If

                If Not bRightStileModified Then
                    dPFStileLF += dSlabsHeight
                End If

                If Not bTopRailModified Then
                    If Not bStdStileTopRail2or5_8 Then
                        dPFStileLF += dSlabsWidth
                    Else
                        dPFRailLF = dSlabsWidth
                    End If
                End If

                ' With the left stile modified on a 36 by 80 slab, the right stile and top rail
                ' give 116 inches, about 9.67 feet. A total under 24 inches is charged as 2 feet.
                If dPFStileLF > 0 Then
                    dPFStileLF /= 12
                    If dPFStileLF > 0 And dPFStileLF < 2 Then dPFStileLF = 2

                    If dPFStileLF > 0 Then
                        ' This lookup relies on sBottom still holding "PFStiles", so the
                        ' TopRail258 assignment below must stay after it.
                        dPFStilePrice = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                        dPFStilePrice *= dPFStileLF
                        dPFStilePrice = MathHelpers.Round(dPFStilePrice, 1, GeneralMath.RoundDirection.vsaRound)
                    End If
                End If

                ' The TopRail258 price is charged for at least 2 feet and is added into
                ' dPFStilePrice, not kept as a separate part.
                If dPFRailLF > 0 Then
                    dPFRailPrice = 0
                    dPFRailLF /= 12
                    If dPFRailLF > 0 And dPFRailLF < 2 Then dPFRailLF = 2

                    If dPFRailLF > 0 Then
                        sBottom = "TopRail258"
                        dPFRailPrice = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                        dPFRailPrice *= dPFRailLF
                        dPFRailPrice = MathHelpers.Round(dPFRailPrice, 1, GeneralMath.RoundDirection.vsaRound)
                        dPFStilePrice += dPFRailPrice
                    End If
                End If

                ' When no bottom rail was priced, outside the bIsVistaLuxeOLFL case, a default
                ' BottomRail7 or BottomRail258 charge is added. It is charged per laminate foot,
                ' with at least 2 feet.
                If dTotBottomRailprice = 0 And dXLBottomRailPrice = 0 And Not bIsVistaLuxeOLFL = True Then
                    If Not bStdBottomRail2or5_8 Then
                        sBottom = "BottomRail7"
                    Else
                        sBottom = "BottomRail258"
                    End If
                    dBottomRailLF = dBottomRailLengths2 'TFS#6117
                    If dBottomRailLF > 0 And dBottomRailLF < 2 Then dBottomRailLF = 2
                    dTotBottomRailprice = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
                    dTotBottomRailprice *= dBottomRailLF
                    dTotBottomRailprice = MathHelpers.Round(dTotBottomRailprice, 1, GeneralMath.RoundDirection.vsaRound)
                End If
            End If
        End If

        'Glass
        If Not bBackToBack Or bIsBackToBack Then
            ' Glass is priced when the door is not back-to-back, or when bIsBackToBack allows it.
            ' Every glass variable is cleared first, so a skipped section contributes zero.
            bGlass1 = False
            bGlass2 = False
            dGlassWidth2 = 0
            dGlassHeight2 = 0
            dGlasssqft2 = 0
            dGlassprice = 0
            dGlassprice2 = 0
            ' Doors other than Full Lite read glass under a Row 2 search. 1 Lite Over 1 Lite sums
            ' its heights, and 2 Lites Over 2 Panels reads a second lite from Column 2.
            If sDoorType <> "Full Lite" Then
                For Each oOpening As Window In CommonConstants.FindSubUnits(oSlabSU, "Opening")
                    For Each oRow As Window In CommonConstants.FindSubUnits(oSlabSU, "Row 2")
                        For Each oGlass As Window In CommonConstants.FindSubUnits(oSlabSU, "Glass")
                            For Each subdimension As Dimension In oGlass.Dimensions
                                If subdimension.DisplayName = "Glass Width" Then
                                    dGlassWidth = subdimension.Value
                                    bGlass1 = True
                                ElseIf subdimension.DisplayName = "Glass Height" Then
                                    dGlassHeight = subdimension.Value
                                End If
                            Next
                        Next
                    Next

                    ' dLiteCount starts at 1 and stops at 2, so only the first two Glass Height
                    ' values are summed. Lites of 20 and 22 inches give a combined height of 42.
                    If sDoorType = "1 Lite Over 1 Lite" Then
                        dLiteCount = 1
                        dGlassHeight = 0
                        For Each oGlass As Window In CommonConstants.FindSubUnits(oSlabSU, "Glass")
                            For Each subdimension As Dimension In oGlass.Dimensions
                                If subdimension.DisplayName = "Glass Height" AndAlso dLiteCount <= 2 Then
                                    dGlassHeight += subdimension.Value
                                    dLiteCount += 1
                                End If
                            Next
                        Next
                    End If

                    If sDoorType = "2 Lites Over 2 Panels" Then
                        For Each oColumn As Window In CommonConstants.FindSubUnits(oSlabSU, "Column 2")
                            For Each oGlass As Window In CommonConstants.FindSubUnits(oSlabSU, "Glass")
                                For Each subdimension As Dimension In oGlass.Dimensions
                                    If subdimension.DisplayName = "Glass Width" Then
                                        dGlassWidth2 = subdimension.Value
                                        bGlass2 = True
                                    ElseIf subdimension.DisplayName = "Glass Height" Then
                                        dGlassHeight2 = subdimension.Value
                                    End If
                                Next
                            Next
                        Next
                    End If
                Next
            End If

            If sDoorType = "Full Lite" Then
                For Each oGlass As Window In CommonConstants.FindSubUnits(oSlabSU, "Glass")
                    For Each subdimension As Dimension In oGlass.Dimensions
                        If subdimension.DisplayName = "Glass Width" Then
                            dGlassWidth = subdimension.Value
                            bGlass1 = True
                        ElseIf subdimension.DisplayName = "Glass Height" Then
                            dGlassHeight = subdimension.Value
                        End If
                    Next
                Next
            End If

            ' The area is computed only when both sides are positive. Otherwise dGlasssqft keeps
            ' its earlier value and is raised to the 2 square foot minimum when priced.
            If bGlass1 AndAlso (dGlassWidth > 0 And dGlassHeight > 0) Then
                dGlassWidth = MathHelpers.Round(dGlassWidth, 2, GeneralMath.RoundDirection.vsaRound)
                dGlassHeight = MathHelpers.Round(dGlassHeight, 2, GeneralMath.RoundDirection.vsaRound)
                dGlasssqft = dGlassWidth * dGlassHeight / 144
            End If

            If bGlass2 AndAlso (dGlassWidth2 > 0 And dGlassHeight2 > 0) Then
                dGlassWidth2 = MathHelpers.Round(dGlassWidth2, 2, GeneralMath.RoundDirection.vsaRound)
                dGlassHeight2 = MathHelpers.Round(dGlassHeight2, 2, GeneralMath.RoundDirection.vsaRound)
                dGlasssqft2 = dGlassWidth2 * dGlassHeight2 / 144
            End If

            sGlassCode = " "
            sGlassTint = " "
            ' The glass code and tint pick the row and column of table "186". A glass answer
            ' containing H-K, Insulated or Solar selects one code, and any other answer selects
            ' SGL. An unlisted tint falls back to the same tint as Clear.
            If sGB.Contains("H-K") Or sGB.Contains("Insulated") Or sGB.Contains("Solar") Then
                sGlassCode = "HK"
            Else
                sGlassCode = "SGL"
            End If

            If sGlassB = "Clear" Then
                sGlassTint = "TE"
            ElseIf sGlassB = "Bronze" Then
                sGlassTint = "P6"
            ElseIf sGlassB = "Grey" Then
                sGlassTint = "GR"
            Else
                sGlassTint = "TE"
            End If

            If bGlass1 Then
                dGlassprice = oParentWindow.LookupPricingAttr(sGlassCode, "186", sGlassTint, "-", iPriceBookID)
                ' Glass is billed for at least 2 square feet. A 12 by 20 lite (about 1.67 square
                ' feet) is charged as 2, while 20 by 24 (about 3.33) is charged as measured.
                If dGlasssqft < 2 Then dGlasssqft = 2
                dGlassprice = dGlasssqft * dGlassprice
                dGlassprice = MathHelpers.Round(dGlassprice, 1, GeneralMath.RoundDirection.vsaRound)
            End If

            If bGlass2 Then
                dGlassprice2 = oParentWindow.LookupPricingAttr(sGlassCode, "186", sGlassTint, "-", iPriceBookID)
                If dGlasssqft2 < 2 Then dGlasssqft2 = 2
                dGlassprice2 = dGlasssqft2 * dGlassprice2
                dGlassprice2 = MathHelpers.Round(dGlassprice2, 1, GeneralMath.RoundDirection.vsaRound)
            End If

            dTotalGlassPrice = dGlassprice + dGlassprice2
        End If

        'Non-standard size charges
        If bBackToBack Or bIsDoorLockEntryNoncustomDoorPriced Then
            ' Non-standard size charges apply to back-to-back or lock-table priced doors that are
            ' not Oversized and not folding windows. They are suppressed by the remodel pricing
            ' exception.
            If sMatl = "Wood" And Not sNomSize = "Oversized" And Not bIsFoldingWindow Then
                ' When both height and width are custom, the combined charge goes into
                ' dNonStdHeightPrice alone. Wood tables are keyed by sOpt, and Extruded tables by
                ' sMatl, plus the glass answer for single-glazed units.
                If bDoorCustomHeight And bDoorCustomWidth And Not bRemodbyCustomSizeForPricingException Then
                    dNonStdHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Both NGI 2017", "0", sOpt, "", iPriceBookID)
                ElseIf bDoorCustomWidth And Not bRemodbyCustomSizeForPricingException Then
                    dNonStdWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Width NGI 2017", "0", sOpt, "", iPriceBookID)
                ElseIf bDoorCustomHeight And Not bRemodbyCustomSizeForPricingException Then
                    dNonStdHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Height NGI 2017", "0", sOpt, "", iPriceBookID)
                End If
            ElseIf sMatl = "Extruded" And Not sNomSize = "Oversized" And Not bIsFoldingWindow Then
                If bIsInsulated Then
                    If bDoorCustomHeight And bDoorCustomWidth And Not bRemodbyCustomSizeForPricingException Then
                        dNonStdHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Both INS 2017", "0", sMatl, "", iPriceBookID)
                    ElseIf bDoorCustomWidth And Not bRemodbyCustomSizeForPricingException Then
                        dNonStdWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Width INS 2017", "0", sMatl, "", iPriceBookID)
                    ElseIf bDoorCustomHeight And Not bRemodbyCustomSizeForPricingException Then
                        dNonStdHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Height INS 2017", "0", sMatl, "", iPriceBookID)
                    End If
                ElseIf bDoorCustomHeight And bDoorCustomWidth And Not bRemodbyCustomSizeForPricingException Then
                    dNonStdHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Both SGL 2017", "0", sMatl, sGB, iPriceBookID)
                ElseIf bDoorCustomWidth And Not bRemodbyCustomSizeForPricingException Then
                    dNonStdWidthPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Width SGL 2017", "0", sMatl, sGB, iPriceBookID)
                ElseIf bDoorCustomHeight And Not bRemodbyCustomSizeForPricingException Then
                    dNonStdHeightPrice = DataAccess.LookupPricingAttr("XD Panel Non-Std Height SGL 2017", "0", sMatl, sGB, iPriceBookID)
                End If
            End If
        End If

        ' The four row flat-panel costs and the four crossbuck costs are summed here. Every final
        ' sum uses these totals rather than the separate row values.
        bUseSpecialConfiguration = False
        dTotalFlatPanelPrice = dFlatPanelPrice + dFlatPanelPrice2 + dFlatPanelPrice3 + dFlatPanelPrice4
        dTotalModifiableRailCost = dModifiableRailCost + dModifiableRailCost2 + dModifiableRailCost3 + dModifiableRailCost4

        ' The crossrail location charge must be looked up before the custom total below so that it
        ' takes part in the comparison. Wood "Craftsman" doors get none, and Extruded doors choose
        ' the insulated or single-glazed row.
        If bEntryDoorCustomLockRailLocation Then
            If sMatl = "Wood" And Not sModel = "Craftsman" Then
                sBottom = "CrossRailLocationChanged"
                dCrossRailLocationPrice = oParentWindow.LookupPricingAttr(sBottom, "175", "-", "-", iPriceBookID)
            ElseIf sMatl = "Extruded" Then
                If bIsInsulated Then
                    sBottom = "CrossRailLocationChangedIns"
                Else
                    sBottom = "CrossRailLocationChangedSgl"
                End If
                dCrossRailLocationPrice = oParentWindow.LookupPricingAttr(sBottom, "176", "-", "-", iPriceBookID)
            End If
        End If

        'Compare the custom stile and rail charges against the special configuration charge
        If bCustomDoorPriced Then
            ' The custom total gathers every rail and stile price, the crossrail location charge
            ' and the non-standard size charges.
            dCustomTotal = 0
            If bIsBottomRail Or dBottomRailPrice > 0 Or dTotBottomRailprice > 0 Or dXLBottomRailPrice > 0 Then
                dCustomTotal = dCustomTotal + dBottomRailPrice + dTotBottomRailprice + dXLBottomRailPrice
            End If
            If bIsLeftStile Or dTotalLSRate > 0 Or dTotalLSPrice > 0 Or dLockstilePrice > 0 Then
                dCustomTotal = dCustomTotal + dTotalLSRate + dTotalLSPrice + dLockstilePrice
            End If
            If bIsRightStile Or dTotalRSLSPrice > 0 Or dMatchingStile > 0 Or dMatchingRail > 0 Then
                dCustomTotal = dCustomTotal + dTotalRSLSPrice + dMatchingStile + dMatchingRail
            End If
            If bIsTopRail Or dTopRailStdPrice > 0 Or dtoprailprice1 > 0 Or dtoprailprice2 > 0 Then
                dCustomTotal = dCustomTotal + dTopRailStdPrice + dtoprailprice1 + dtoprailprice2
            End If
            If bEntryDoorCustomLockRailLocation Then
                dCustomTotal += dCrossRailLocationPrice
            End If
            dCustomTotal = dCustomTotal + dNonStdWidthPrice + dNonStdHeightPrice
            ' If the parts cost more than the special configuration charge, the charge replaces
            ' them and every part is zeroed. For example, parts of 120 and 80 against a charge of
            ' 175 use 175. Otherwise the charge is dropped to zero and the parts stand.
            If dCustomTotal > dSpecialConfigurationCharge Then
                bUseSpecialConfiguration = True
                If bUseSpecialConfiguration Then
                    dNonStdWidthPrice = 0
                    dNonStdHeightPrice = 0
                    dCrossRailLocationPrice = 0
                    dTopRailStdPrice = 0
                    dtoprailprice1 = 0
                    dtoprailprice2 = 0
                    dTotalRSLSPrice = 0
                    dMatchingStile = 0
                    dMatchingRail = 0
                    dTotalLSRate = 0
                    dTotalLSPrice = 0
                    dLockstilePrice = 0
                    dBottomRailPrice = 0
                    dTotBottomRailprice = 0
                    dXLBottomRailPrice = 0
                End If
            Else
                dSpecialConfigurationCharge = 0
            End If
        End If

        ' A lock-table priced door has its panel, glass, vertical rail, infill and most
        ' intermediate prices zeroed here. lEurolockPrice takes their place in the sums below. The
        ' rail and stile prices are kept.
        If bIsDoorLockEntryNoncustomDoorPriced Then
            dVerticalRailPrice = 0
            dPFStilePrice = 0
            dStandardWidePrice = 0
            dTotalGlassPrice = 0
            dTotalInfillFlatPanel = 0
            dWoodPanelPrice0 = 0
            dWoodPanelPrice1 = 0
            dWoodPanelPrice1x = 0
            dWoodPanelPrice2 = 0
            dWoodPanelPrice2x = 0
            dWoodPanelPrice3 = 0
            dWoodPanelPrice3x = 0
            dWoodPanelPrice4 = 0
            dWoodPanelPrice4x = 0
            dPFRailPrice1 = 0
            dPFRailPrice1x = 0
            dPFRailPrice2 = 0
            dModifiableRailCost3 = 0
            dModifiableRailCost4 = 0
            dPFStopLengthPrice1 = 0
            dPFStopLengthPrice2 = 0
            dPFStopLengthPrice3 = 0
            dPFStopLengthPrice4 = 0
        End If

        'Folding window not priced as a door
        If bIsFoldingWindow And Not bIsFoldingWindowPriceAsDoor Then
            ' Folding windows not priced as doors leave out glass, vertical rail, infill and the
            ' standard wide price, except where the 245 floor falls back to it. The non-standard
            ' size charges are also left out.
            If sMatl <> "Extruded" Then
                If bUseSpecialConfiguration Then
                    If bIsDoorLockEntryNoncustomDoorPriced Then
                        dPrice = lEurolockPrice + dSpecialConfigurationCharge
                    ElseIf Not bIsDoorLockEntryNoncustomDoorPriced Then
                        dPrice = dTopRailStdPrice + dBottomRailPrice + dTotalLSRate + dTotalRSLSPrice + dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                            dWoodPanelPrice1 + dWoodPanelPrice1x + dWoodPanelPrice2 + dWoodPanelPrice2x + dWoodPanelPrice3 + dWoodPanelPrice3x + dWoodPanelPrice4 + dWoodPanelPrice4x +
                            dCrossRailLocationPrice + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dWoodPanelPrice0 + dExtraSectPrice + dExtraFramePrice + dTotalModifiableRailCost + dTotalFlatPanelPrice + dSpecialConfigurationCharge
                        ' If the component sum plus the special charge is 245 or less, the price
                        ' falls back to the standard wide price plus the special charge. For
                        ' example, components of 150 with a charge of 90 make 240, so the price
                        ' becomes dStandardWidePrice + 90.
                        If dPrice <= 245 Then
                            dPrice = dStandardWidePrice + dSpecialConfigurationCharge
                        End If
                    End If
                ElseIf Not bUseSpecialConfiguration Then
                    If bIsDoorLockEntryNoncustomDoorPriced Then
                        dPrice = dTopRailStdPrice + dBottomRailPrice + dTotalLSRate + dTotalRSLSPrice + dCrossRailLocationPrice + dExtraSectPrice + dExtraFramePrice + dTotalModifiableRailCost + dTotalFlatPanelPrice + lEurolockPrice
                    Else
                        dPrice = dTopRailStdPrice + dBottomRailPrice + dTotalLSRate + dTotalRSLSPrice + dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                            dWoodPanelPrice1 + dWoodPanelPrice1x + dWoodPanelPrice2 + dWoodPanelPrice2x + dWoodPanelPrice3 + dWoodPanelPrice3x + dWoodPanelPrice4 + dWoodPanelPrice4x +
                            dCrossRailLocationPrice + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dWoodPanelPrice0 + dExtraSectPrice + dExtraFramePrice + dTotalModifiableRailCost + dTotalFlatPanelPrice
                    End If
                End If
            ElseIf sMatl = "Extruded" Then
                If bIsDoorLockEntryNoncustomDoorPriced Then
                    If bUseSpecialConfiguration Then
                        dPrice = lEurolockPrice + dSpecialConfigurationCharge
                    ElseIf Not bUseSpecialConfiguration Then
                        ' The lock-table Extruded sum without special configuration uses the
                        ' secondary table 176 parts (dtoprailprice2, dXLBottomRailPrice,
                        ' dLockstilePrice, dMatchingRail). Since those intermediate prices were
                        ' zeroed, it is mostly rails, stiles and lEurolockPrice. It has the same
                        ' 245 floor.
                        dPrice = dTopRailStdPrice + dtoprailprice2 + dBottomRailPrice + dXLBottomRailPrice + dTotalLSRate + dLockstilePrice + dTotalRSLSPrice + dMatchingRail +
                            dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                            dWoodPanelPrice1 + dWoodPanelPrice1x + dWoodPanelPrice2 + dWoodPanelPrice2x + dWoodPanelPrice3 + dWoodPanelPrice3x + dWoodPanelPrice4 + dWoodPanelPrice4x +
                            dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dExtraSectPrice + dExtraFramePrice + dTotalModifiableRailCost + dTotalFlatPanelPrice + lEurolockPrice
                        If dPrice <= 245 Then
                            dPrice = dStandardWidePrice + dSpecialConfigurationCharge
                        End If
                    End If
                ElseIf bUseSpecialConfiguration Then
                    If bIsDoorLockEntryNoncustomDoorPriced Then
                        dPrice = lEurolockPrice + dSpecialConfigurationCharge
                    ElseIf Not bIsDoorLockEntryNoncustomDoorPriced Then
                        dPrice = dTopRailStdPrice + dtoprailprice1 + dBottomRailPrice + dTotBottomRailprice + dTotalLSRate + dTotalLSPrice + dTotalRSLSPrice + dMatchingStile +
                            dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                            dWoodPanelPrice1 + dWoodPanelPrice1x + dWoodPanelPrice2 + dWoodPanelPrice2x + dWoodPanelPrice3 + dWoodPanelPrice3x + dWoodPanelPrice4 + dWoodPanelPrice4x +
                            dCrossRailLocationPrice + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dWoodPanelPrice0 + dExtraSectPrice + dExtraFramePrice + dTotalModifiableRailCost + dTotalFlatPanelPrice + dSpecialConfigurationCharge
                        ' Here the floor falls back to the lock price plus the special charge, not
                        ' to the standard wide price.
                        If dPrice <= 245 Then
                            dPrice = lEurolockPrice + dSpecialConfigurationCharge
                        End If
                    End If
                ElseIf Not bUseSpecialConfiguration Then
                    If bIsDoorLockEntryNoncustomDoorPriced Then
                        dPrice = dTopRailStdPrice + dtoprailprice1 + dBottomRailPrice + dTotBottomRailprice + dTotalLSRate + dTotalLSPrice + dTotalRSLSPrice + dMatchingStile +
                            dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                            dWoodPanelPrice1 + dWoodPanelPrice1x + dWoodPanelPrice2 + dWoodPanelPrice2x + dWoodPanelPrice3 + dWoodPanelPrice3x + dWoodPanelPrice4 + dWoodPanelPrice4x +
                            dCrossRailLocationPrice + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dExtraSectPrice + dExtraFramePrice + dTotalModifiableRailCost + dTotalFlatPanelPrice + lEurolockPrice
                    Else
                        dPrice = dTopRailStdPrice + dtoprailprice1 + dBottomRailPrice + dTotBottomRailprice + dTotalLSRate + dTotalLSPrice + dTotalRSLSPrice + dMatchingStile +
                            dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                            dWoodPanelPrice1 + dWoodPanelPrice1x + dWoodPanelPrice2 + dWoodPanelPrice2x + dWoodPanelPrice3 + dWoodPanelPrice3x + dWoodPanelPrice4 + dWoodPanelPrice4x +
                            dCrossRailLocationPrice + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dWoodPanelPrice0 + dExtraSectPrice + dExtraFramePrice + dTotalModifiableRailCost + dTotalFlatPanelPrice
                    End If
                End If
            End If
        End If

        'Doors and folding windows priced as doors
        If Not (bIsFoldingWindow And Not bIsFoldingWindowPriceAsDoor) Then
            ' Doors and folding windows priced as doors branch on panel thickness. Only the
            ' thicker "2 1/4" panel is later scaled by the frame multiplier.
            If sPanelThickness <> "2 1/4""" Then
                ' Wood units add glass, infill, vertical rail and standard wide prices. These are
                ' already zero when the door is lock-table priced, so that case lists only the
                ' rail, stile and lock parts.
                If sMatl <> "Extruded" Then
                    If bUseSpecialConfiguration Then
                        If bIsDoorLockEntryNoncustomDoorPriced Then
                            dPrice = lEurolockPrice + dSpecialConfigurationCharge
                        ElseIf bUseSpecialConfiguration Then
                            dPrice = dTopRailStdPrice + dBottomRailPrice + dTotalLSRate + dTotalRSLSPrice + dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                                dTotalInfillFlatPanel + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dExtraSectPrice + dExtraFramePrice + dTotalGlassPrice + dVerticalRailPrice + dStandardWidePrice +
                                dTotalModifiableRailCost + dTotalFlatPanelPrice + dSpecialConfigurationCharge
                        End If
                    ElseIf Not bUseSpecialConfiguration Then
                        If bIsDoorLockEntryNoncustomDoorPriced Then
                            dPrice = dTopRailStdPrice + dBottomRailPrice + dTotalLSRate + dTotalRSLSPrice + dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                                dCrossRailLocationPrice + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dExtraSectPrice + dExtraFramePrice + dTotalModifiableRailCost + dTotalFlatPanelPrice +
                                dNonStdWidthPrice + dNonStdHeightPrice + lEurolockPrice
                        Else
                            dPrice = dTopRailStdPrice + dBottomRailPrice + dTotalLSRate + dTotalRSLSPrice + dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                                dTotalInfillFlatPanel + dCrossRailLocationPrice + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dExtraSectPrice + dExtraFramePrice + dTotalGlassPrice +
                                dVerticalRailPrice + dStandardWidePrice + dTotalModifiableRailCost + dTotalFlatPanelPrice + dNonStdWidthPrice + dNonStdHeightPrice
                        End If
                    End If
                ElseIf sMatl = "Extruded" And bBackToBack Then
                    ' Extruded back-to-back doors use the secondary table 176 parts on top of
                    ' dStandardWidePrice. Not-back-to-back Extruded doors use the primary parts,
                    ' dVerticalRailPrice and dPFStilePrice.
                    If bUseSpecialConfiguration Then
                        If bIsDoorLockEntryNoncustomDoorPriced Then
                            dPrice = lEurolockPrice + dSpecialConfigurationCharge
                        Else
                            dPrice = dtoprailprice2 + dXLBottomRailPrice + dLockstilePrice + dMatchingRail + dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                                dWoodPanelPrice1 + dWoodPanelPrice1x + dWoodPanelPrice2 + dWoodPanelPrice2x + dWoodPanelPrice3 + dWoodPanelPrice3x + dWoodPanelPrice4 + dWoodPanelPrice4x +
                                dCrossRailLocationPrice + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dWoodPanelPrice0 + dTotalGlassPrice + dExtraSectPrice + dExtraFramePrice + dStandardWidePrice +
                                dTotalModifiableRailCost + dTotalFlatPanelPrice + dNonStdWidthPrice + dNonStdHeightPrice + dSpecialConfigurationCharge
                        End If
                    ElseIf Not bUseSpecialConfiguration Then
                        If bIsDoorLockEntryNoncustomDoorPriced Then
                            ' The lock-table back-to-back sum keeps only the secondary rail and
                            ' stile parts, the crossrail location and flat panel charges, and the
                            ' size charges on top of lEurolockPrice.
                            dPrice = dtoprailprice2 + dXLBottomRailPrice + dLockstilePrice + dMatchingRail + dCrossRailLocationPrice + dExtraSectPrice + dTotalFlatPanelPrice +
                                dNonStdWidthPrice + dNonStdHeightPrice + lEurolockPrice
                        Else
                            dPrice = dtoprailprice2 + dXLBottomRailPrice + dLockstilePrice + dMatchingRail + dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                                dWoodPanelPrice1 + dWoodPanelPrice1x + dWoodPanelPrice2 + dWoodPanelPrice2x + dWoodPanelPrice3 + dWoodPanelPrice3x + dWoodPanelPrice4 + dWoodPanelPrice4x +
                                dCrossRailLocationPrice + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dWoodPanelPrice0 + dTotalGlassPrice + dExtraSectPrice + dExtraFramePrice + dStandardWidePrice +
                                dTotalModifiableRailCost + dTotalFlatPanelPrice + dNonStdWidthPrice + dNonStdHeightPrice
                        End If
                    End If
                ElseIf sMatl = "Extruded" And Not bBackToBack Then
                    If bUseSpecialConfiguration Then
                        If bIsDoorLockEntryNoncustomDoorPriced Then
                            dPrice = lEurolockPrice + dSpecialConfigurationCharge
                        Else
                            dPrice = dTopRailStdPrice + dtoprailprice1 + dBottomRailPrice + dTotBottomRailprice + dTotalLSRate + dTotalLSPrice + dTotalRSLSPrice + dMatchingStile +
                                dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                                dWoodPanelPrice1 + dWoodPanelPrice1x + dWoodPanelPrice2 + dWoodPanelPrice2x + dWoodPanelPrice3 + dWoodPanelPrice3x + dWoodPanelPrice4 + dWoodPanelPrice4x +
                                dCrossRailLocationPrice + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dWoodPanelPrice0 + dTotalGlassPrice + dVerticalRailPrice + dPFStilePrice + dExtraSectPrice +
                                dExtraFramePrice + dStandardWidePrice + dTotalModifiableRailCost + dTotalFlatPanelPrice + dNonStdWidthPrice + dNonStdHeightPrice + dSpecialConfigurationCharge
                        End If
                    ElseIf Not bUseSpecialConfiguration Then
                        If bIsDoorLockEntryNoncustomDoorPriced Then
                            dPrice = dTopRailStdPrice + dtoprailprice1 + dBottomRailPrice + dTotBottomRailprice + dTotalLSRate + dTotalLSPrice + dTotalRSLSPrice + dMatchingStile +
                                dCrossRailLocationPrice + dExtraSectPrice + dExtraFramePrice + dTotalModifiableRailCost + dTotalFlatPanelPrice + dNonStdWidthPrice + dNonStdHeightPrice + lEurolockPrice
                        Else
                            dPrice = dTopRailStdPrice + dtoprailprice1 + dBottomRailPrice + dTotBottomRailprice + dTotalLSRate + dTotalLSPrice + dTotalRSLSPrice + dMatchingStile +
                                dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                                dWoodPanelPrice1 + dWoodPanelPrice1x + dWoodPanelPrice2 + dWoodPanelPrice2x + dWoodPanelPrice3 + dWoodPanelPrice3x + dWoodPanelPrice4 + dWoodPanelPrice4x +
                                dCrossRailLocationPrice + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dWoodPanelPrice0 + dTotalGlassPrice + dVerticalRailPrice + dPFStilePrice + dExtraSectPrice +
                                dExtraFramePrice + dStandardWidePrice + dTotalModifiableRailCost + dTotalFlatPanelPrice + dNonStdWidthPrice + dNonStdHeightPrice
                        End If
                    End If
                End If
            ElseIf sPanelThickness = "2 1/4""" Then
                ' At the 2 1/4 thickness the sums leave out the non-standard size charges, which
                ' are added after the multiplier instead.
                If sMatl <> "Extruded" Then
                    If bUseSpecialConfiguration Then
                        If bIsDoorLockEntryNoncustomDoorPriced Then
                            dPrice = lEurolockPrice + dSpecialConfigurationCharge
                        Else
                            dPrice = dTopRailStdPrice + dBottomRailPrice + dTotalLSRate + dTotalRSLSPrice + dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                                dTotalInfillFlatPanel + dCrossRailLocationPrice + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dWoodPanelPrice0 + dTotalGlassPrice + dVerticalRailPrice +
                                dExtraSectPrice + dExtraFramePrice + dStandardWidePrice + dTotalModifiableRailCost + dTotalFlatPanelPrice + dSpecialConfigurationCharge
                        End If
                    ElseIf Not bUseSpecialConfiguration Then
                        If bIsDoorLockEntryNoncustomDoorPriced Then
                            dPrice = dTopRailStdPrice + dBottomRailPrice + dTotalLSRate + dTotalRSLSPrice + dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                                dCrossRailLocationPrice + dExtraSectPrice + dExtraFramePrice + dTotalModifiableRailCost + dTotalFlatPanelPrice + lEurolockPrice
                        Else
                            dPrice = dTopRailStdPrice + dBottomRailPrice + dTotalLSRate + dTotalRSLSPrice + dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                                dTotalInfillFlatPanel + dCrossRailLocationPrice + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dWoodPanelPrice0 + dTotalGlassPrice + dVerticalRailPrice +
                                dExtraSectPrice + dExtraFramePrice + dStandardWidePrice + dTotalModifiableRailCost + dTotalFlatPanelPrice
                        End If
                    End If
                ElseIf sMatl = "Extruded" And bBackToBack Then
                    If bUseSpecialConfiguration Then
                        If bIsDoorLockEntryNoncustomDoorPriced Then
                            dPrice = dSpecialConfigurationCharge + lEurolockPrice
                        Else
                            dPrice = dtoprailprice2 + dXLBottomRailPrice + dLockstilePrice + dMatchingRail + dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                                dWoodPanelPrice1 + dWoodPanelPrice1x + dWoodPanelPrice2 + dWoodPanelPrice2x + dWoodPanelPrice3 + dWoodPanelPrice3x + dWoodPanelPrice4 + dWoodPanelPrice4x +
                                dCrossRailLocationPrice + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dWoodPanelPrice0 + dTotalGlassPrice + dExtraSectPrice + dExtraFramePrice + dStandardWidePrice +
                                dTotalModifiableRailCost + dTotalFlatPanelPrice + dSpecialConfigurationCharge
                        End If
                    ElseIf Not bUseSpecialConfiguration Then
                        If Not bIsDoorLockEntryNoncustomDoorPriced Then
                            dPrice = dtoprailprice2 + dXLBottomRailPrice + dLockstilePrice + dMatchingRail + dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                                dWoodPanelPrice1 + dWoodPanelPrice1x + dWoodPanelPrice2 + dWoodPanelPrice2x + dWoodPanelPrice3 + dWoodPanelPrice3x + dWoodPanelPrice4 + dWoodPanelPrice4x +
                                dCrossRailLocationPrice + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dWoodPanelPrice0 + dTotalGlassPrice + dExtraSectPrice + dExtraFramePrice + dStandardWidePrice +
                                dTotalModifiableRailCost + dTotalFlatPanelPrice
                        Else
                            ' The lock-table back-to-back sum here keeps only the secondary rail
                            ' and stile parts, the crossrail location and flat panel charges, and
                            ' lEurolockPrice.
                            dPrice = dtoprailprice2 + dXLBottomRailPrice + dLockstilePrice + dMatchingRail + dCrossRailLocationPrice + dTotalFlatPanelPrice + lEurolockPrice
                        End If
                    End If
                ElseIf sMatl = "Extruded" And Not bBackToBack Then
                    If bUseSpecialConfiguration Then
                        If bIsDoorLockEntryNoncustomDoorPriced Then
                            dPrice = dSpecialConfigurationCharge + lEurolockPrice
                        Else
                            dPrice = dTopRailStdPrice + dtoprailprice1 + dBottomRailPrice + dTotBottomRailprice + dTotalLSRate + dTotalLSPrice + dTotalRSLSPrice + dMatchingStile +
                                dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                                dWoodPanelPrice1 + dWoodPanelPrice1x + dWoodPanelPrice2 + dWoodPanelPrice2x + dWoodPanelPrice3 + dWoodPanelPrice3x + dWoodPanelPrice4 + dWoodPanelPrice4x +
                                dCrossRailLocationPrice + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dWoodPanelPrice0 + dTotalGlassPrice + dVerticalRailPrice + dPFStilePrice + dExtraSectPrice +
                                dExtraFramePrice + dStandardWidePrice + dTotalModifiableRailCost + dTotalFlatPanelPrice + dSpecialConfigurationCharge
                        End If
                    End If
                    ' This is a separate If from the one above, but the two cannot both apply,
                    ' since one needs special configuration and the other needs it off.
                    If Not bUseSpecialConfiguration Then
                        If bIsDoorLockEntryNoncustomDoorPriced Then
                            dPrice = dTopRailStdPrice + dtoprailprice1 + dBottomRailPrice + dTotBottomRailprice + dTotalLSRate + dTotalLSPrice + dTotalRSLSPrice + dMatchingStile +
                                dCrossRailLocationPrice + dTotalFlatPanelPrice + lEurolockPrice
                        ElseIf Not bIsDoorLockEntryNoncustomDoorPriced Then
                            dPrice = dTopRailStdPrice + dtoprailprice1 + dBottomRailPrice + dTotBottomRailprice + dTotalLSRate + dTotalLSPrice + dTotalRSLSPrice + dMatchingStile +
                                dPFStopLengthPrice1 + dPFStopLengthPrice2 + dPFStopLengthPrice3 + dPFStopLengthPrice4 +
                                dWoodPanelPrice1 + dWoodPanelPrice1x + dWoodPanelPrice2 + dWoodPanelPrice2x + dWoodPanelPrice3 + dWoodPanelPrice3x + dWoodPanelPrice4 + dWoodPanelPrice4x +
                                dCrossRailLocationPrice + dPFRailPrice1 + dPFRailPrice2 + dPFRailPrice3 + dWoodPanelPrice0 + dTotalGlassPrice + dVerticalRailPrice + dPFStilePrice + dExtraSectPrice +
                                dExtraFramePrice + dStandardWidePrice + dTotalModifiableRailCost + dTotalFlatPanelPrice
                        End If
                    End If
                End If
            End If
        End If

        If sPanelThickness = "2 1/4""" Then
            ' The multiplier scales the whole chosen sum, including the special charge and lock
            ' price. A sum of 400 with a multiplier of 1.2 gives 480.
            dFrameThicknessMultiplier = DataAccess.LookupPricingAttr("XDFrameThicknessMultiplier 2017", "0", sOpt, "", iPriceBookID)
            dPrice *= dFrameThicknessMultiplier
            ' Size charges are added after scaling and only without special configuration, so they
            ' are never multiplied. A width charge of 50 turns 480 into 530.
            If Not bUseSpecialConfiguration Then
                dPrice = dPrice + dNonStdHeightPrice + dNonStdWidthPrice
            End If
        End If

        ' A door, or a folding window priced as a door, whose sum is exactly zero returns 999998.
        ' Folding windows not priced as doors can return zero.
        If Not (bIsFoldingWindow And Not bIsFoldingWindowPriceAsDoor) AndAlso dPrice = 0 Then
            dPrice = 999998
        End If

        ' The final rounding applies to every path, including the 999998 value.
        dPrice = MathHelpers.Round(dPrice, 1, GeneralMath.RoundDirection.vsaRound)
        Return dPrice
    End Function

End Class
