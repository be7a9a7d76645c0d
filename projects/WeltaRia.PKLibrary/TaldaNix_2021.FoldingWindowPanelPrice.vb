' Computes panel prices by reading the parent window's question answers and combining price book
' lookups that are scaled by lengths in feet (inches divided by 12) and areas in square feet
' (square inches divided by 144). Both functions resolve the parent window with GetParentWindow
' and take the price book ID from its LibraryObject; every lookup after that receives that ID.
' FoldingWindowPanelPrice builds its total from the sash OSM size and then may replace it with a
' custom stile-and-rail price or scale it by a thickness multiplier. OversizedDoorPanelPrice reads
' the slab's own size and the widths of its head rail, sill rail and stile sub-units, and those
' widths choose which lookup keys apply. Each function reads all its inputs fresh on every call.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Data.OleDb
Imports ZALDETIA.ClassLibrary
Imports WeltaRia
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia.PKLibrary.SharedLibrary.MathHelpers
Imports VB = Microsoft.VisualBasic
Imports WeltaRia.ProductCreation

Partial Public Class TaldaNix_2021
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Adds a base charge, a perimeter charge, an area charge and a stile charge. The order is
    ''' fixed: the sum is kept as a fallback, the custom override may replace it, the thickness
    ''' multiplier may scale it, and a zero result falls back to the kept sum before the final
    ''' rounding.
    ''' </summary>
    Private Function FoldingWindowPanelPrice(ByVal oCommon As VSACommon, ByVal oSlabSU As Window) As Single

        '---------------------------


        'DIMENSIONS AND VARIABLES
        '---------------------------

        Dim bCustomStileRailDoor As Boolean
        Dim bPricedAsDoor As Boolean

        'GET QUESTIONS
        '---------------
        Dim poParentWindow As AWindow = GetParentWindow(oSlabSU)
        ' The price book ID from the parent's library object keys every lookup in this function.
        Dim iProduct As Integer = GetPriceBookID(poParentWindow.LibraryObject)

        '22-289 use nominal size instead of custom size
        Dim sWidth As String = GetQuestionCurrentBackEndValue(poParentWindow, "Unit", "Nominal Size", False, "")
        '22-289 use nominal size instead of custom size

        Dim sLookup As String = GetQuestionCurrentBackEndValue(poParentWindow, "Unit", "Pricing Lookup", False, "")
        Dim sModel As String = GetQuestionCurrentBackEndValue(poParentWindow, "Unit", "Model", True, "")
        Dim sSashMat As String = GetQuestionCurrentBackEndValue(poParentWindow, "Unit", "Sash Material", True, "")
        Dim sFrameType As String = GetQuestionCurrentBackEndValue(poParentWindow, "Unit", "Frame Type", True, "")
        Dim sPanelStyle As String = GetQuestionCurrentBackEndValue(poParentWindow, "Unit", "Panel Style", True, "")
        Dim sPanelThickness As String = GetQuestionCurrentBackEndValue(poParentWindow, "Unit", "Panel Thickness", True, "")
        ' This glazing answer is compared as an exact string below, so it alone decides between
        ' the SGL and INS square-foot tables.
        Dim sGF As String = GetQuestionCurrentBackEndValue(poParentWindow, "Glass", "Glass", True, "")


        'Check to see if the door has custom stiles and rails
        bCustomStileRailDoor = CC_IsCustomStileRailDoor(poParentWindow)

        'Check to see if the window is priced as a folding door
        bPricedAsDoor = CC_IsFoldingWindowPricedAsDoor(poParentWindow)

        'DIMENSIONS
        '-------------


        'OTHER DIMENSIONS


        'INITIALIZE VARIABLES
        '----------------------

        Dim sSeries As String
        Dim sPriceBookID As String
        Dim sSeriesSubtype As String = ""

        sSeries = "-"

        'GET SERIES NAME AND PRICE BOOK ID
        'PRICING
        '-----------
        Dim fBasePrice As Single = 0
        Dim fSqrFtPrice As Single = 0
        Dim fPerimeterPrice As Single = 0
        Dim fStilePerFt As Single = 0


        'SET VARIABLES WITH LOOKUP DATA
        '--------------------------------
        sSeries = poParentWindow.SeriesName

        'GET OSM WIDTH AND HTS
        Dim dblOSMWidth As Single = CSSharedFunctions.CustomValue("CalculateSashOSMWidth", Nothing, oSlabSU)
        ' The later /12 and /144 conversions treat both OSM values as inches.
        Dim dblOSMHts As Single = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", Nothing, oSlabSU)

        ' A missing series name is replaced with the "-" placeholder.
        If sSeries Is Nothing Then
            sSeries = "-"
        End If
        sPriceBookID = poParentWindow.SeriesID

        ' The base charge is looked up with a composite key of series ID and shape ID joined by
        ' "||". For example, series ID "12" and shape ID "7" give "12||7".
        Dim vAttrAssoc As Object = sPriceBookID & "||" & oSlabSU.ShapeID

        'GET BASE PRICE
        fBasePrice = LookupPricingAttr("GeometricBaseCharge Non-Vinyl - sash only 2017", "0", vAttrAssoc, "Sash Set", iProduct)

        ' This perimeter rate is keyed on the series ID alone and is then multiplied by the OSM
        ' perimeter in feet.
        fPerimeterPrice = LookupPricingAttr("Geometric PF Non-Vinyl Sash Only 2017", "0", sPriceBookID, "", iProduct)

        'CONVERT TO LINEAR FEET
        fPerimeterPrice = fPerimeterPrice * (dblOSMWidth + dblOSMHts) * 2 / 12

        'GET SQR FOOT PRICE
        If sGF = "Single Glazed" Then
            fSqrFtPrice = LookupPricingAttr("Geometric SqrFt Non-Vinyl SGL 2017", "0", oSlabSU.ShapeID, "", iProduct)  ' prod 89
        Else
            ' Any answer other than exactly "Single Glazed", including an empty one, takes the INS
            ' rate.
            fSqrFtPrice = LookupPricingAttr("Geometric SqrFt Non-Vinyl INS 2017", "0", oSlabSU.ShapeID, "", iProduct)
        End If

        'CONVERT TO SQR FEET
        If fSqrFtPrice <> 0 Then
            ' Converts the rate to a charge using the OSM area. A 30 by 60 inch sash is 1800 / 144
            ' = 12.5 square feet, so a rate of 4 gives 50.
            fSqrFtPrice = fSqrFtPrice * dblOSMWidth * dblOSMHts / 144
        End If

        'Add Stile price for Folding Window
        fStilePerFt = LookupPricingAttr("Folding Window Stile Per Foot 2017", "0", sLookup, "", iProduct)
        If fStilePerFt <> 0 Then
            ' Uses the same OSM perimeter as the perimeter charge. A 30 by 60 inch sash gives (30
            ' + 60) * 2 / 12 = 15 feet, so a rate of 3 gives 45.
            fStilePerFt = fStilePerFt * (dblOSMWidth + dblOSMHts) * 2 / 12   'Calculate per linear foot
        End If
        ' Writing to the function name sets the running result, and the steps below read it and
        ' overwrite it.
        FoldingWindowPanelPrice = fBasePrice + fPerimeterPrice + fSqrFtPrice + fStilePerFt                                     'Total price for Folding Window


        'store first price in case neither stile rail price nor custom stile rail price above zero
        Dim fReturnFoldingDoorPrice As Single = FoldingWindowPanelPrice
        ' Stays 0 unless the custom stile-and-rail branch runs.
        Dim fReturnCustomPrice As Single = 0
        Dim fBifoldAdd As Single = 0

        ' override price with stile rail price when those values are above zero
        If sPanelStyle <> "Full Lite" Or bCustomStileRailDoor Then
            'BEGIN OF CUSTOM STILE RAIL DOOR CALC
            fReturnCustomPrice = CustomValue("ReturnCustomStileRailDoorPrice", Nothing, oSlabSU)
            ' The override is applied only when the price so far and the custom price are both
            ' positive. A zero base total stays zero and is caught by the fallback below.
            If FoldingWindowPanelPrice > 0 AndAlso fReturnCustomPrice > 0 Then FoldingWindowPanelPrice = fReturnCustomPrice
        End If

        '2023-306 Frame Thickness multiplier for Bifold - the multiplier is added here in the obvious panel calc AND NOT THE FRAME calcs
        If sPanelThickness = "2 1/4""" Then
            ' Keyed on the Pricing Lookup answer. A returned 1 leaves the price unchanged.
            fBifoldAdd = LookupPricingAttr("XDFrameThicknessMultiplier 2017", "0", sLookup, "", iProduct)
            ' A lookup that returns 0 zeroes the price here, and the zero check below then
            ' restores the unmultiplied total kept earlier.
            FoldingWindowPanelPrice *= fBifoldAdd
        End If

        '2023-306 Frame Thickness multiplier for Bifold - end edit here not in frame calcs.

        If FoldingWindowPanelPrice = 0 Then FoldingWindowPanelPrice = fReturnFoldingDoorPrice

        ' Rounds the final total with midpoints going away from zero, at the default precision of
        ' GeneralMath.Round.
        FoldingWindowPanelPrice = GeneralMath.Round(FoldingWindowPanelPrice, , GeneralMath.RoundDirection.AwayFromZero)
    End Function

    ''' <summary>
    ''' Prices a panel from its own width and height and the widths of its rail and stile sub-units.
    ''' The result adds a perimeter stile adder, wide-member adders, a bottom rail adder, a
    ''' glass-based perimeter charge and, for extruded sash only, a frame total, then subtracts a
    ''' narrow-stile deduct.
    ''' </summary>
    Private Function OversizedDoorPanelPrice(ByVal oCommon As VSACommon, ByVal oSlabSU As Window) As Single
        Dim poParentWindow As AWindow = GetParentWindow(oSlabSU)
        Dim oColl As WindowList
        Dim sPerimSeries As String
        Dim iProductID As Integer
        Dim iPerimeterBasePrice As Single
        Dim iSashBasePrice As Single
        Dim iSashPerFt As Single
        Dim iStilePerFt As Single
        Dim iStilePerFt2 As Single
        Dim iStilePerFt4 As Single
        Dim iAddedTopRailPerFt As Single
        Dim iAddedTopRailPerFt2 As Single
        Dim iAddedTopRailPerFt4 As Single
        Dim iAddedBottomRailPerFt As Single
        Dim iAddedBottomRailPerFt2 As Single
        Dim iAddedBottomRailPerFt4 As Single
        Dim iAddedStilePerFt As Single
        Dim iAddedStilePerFt2 As Single
        Dim iAddedStilePerFt4 As Single
        Dim iAddedAllRailPerFt As Single
        Dim iAddedAllStilePerFt As Single
        Dim fLeftRailDeduct As Single
        Dim fTopRailDeduct As Single
        Dim fRightRailDeduct As Single
        Dim iRailDeduct As Single
        Dim iRailAdd As Single
        Dim fGlassW As Single
        Dim fGlassH As Single
        Dim bMultiSlide As Boolean
        Dim iSqrFtPrice As Single
        Dim iLinFtPrice As Single
        Dim iSashSqrFtPrice As Single
        Dim iSashLinFtPrice As Single
        Dim fWidth As Single
        Dim fHeight As Single
        Dim sPerimeterPricing As String
        Dim oBaseCharge As Window
        Dim oPriceLookupSU As Window
        Dim sGlassType As String
        Dim sGF As String
        Dim sSashMat As String
        Dim sHinging As String
        Dim sModel As String
        Dim sSignificantLabel As String
        Dim sComp As String
        Dim sStiffBack As String
        Dim sGrid As String
        Dim sFrame As String
        Dim sPanelStyle As String
        Dim sPanelThickness As String
        Dim sBackerRail As String
        Dim sLabel As String
        Dim sPriceColumn As String
        Dim dblCalcNominalSizeWidth As Single
        Dim dblCalcNominalSizeHts As Single
        Dim fPanelHeight As Single
        Dim fPanelWidth As Single
        Dim sSeriesSubtype As String
        Dim SinarWindowThickness As Single
        Dim sComponent As String
        Dim sValue As String
        Dim dblArea As Single
        Dim dblPerim As Single

        Dim fPricingPrice As Single = 0
        ' Holds the sill rail's Overall Rail Width, not a price. Its value picks the bottom rail
        ' key in both bottom rail blocks.
        Dim fBottomRailPricingPrice As Single = 0
        Dim iThickness As Single = 0
        Dim iSubstrate As Single = 0
        Dim fSpacerPerimeter As Single = 0
        Dim fSpacerArea As Single = 0
        Dim fCutoutPanelArea As Single = 0
        Dim lCutoutPricing As String = 0
        Dim fStandardPanelArea As Single = 0

        Dim fTopStile As Single = 0
        Dim fSecondStile As Single = 0
        Dim fThirdStile As Single = 0
        Dim fFourthStile As Single = 0
        Dim fTotalStile As Single = 0
        Dim fTotalFrame As Single = 0
        Dim fBottomRail As Single = 0

        Dim fPanelPrice As Single = 0

        ' This price book ID is passed to every LookupPricingAttr call below.
        Dim iProduct As Integer = GetPriceBookID(poParentWindow.LibraryObject)

        'Sash Material of the unit picks the extruded member pricing for the panel
        sSashMat = GetQuestionCurrentBackEndValue(poParentWindow, "Unit", "Sash Material", True, "")
        sHinging = GetQuestionCurrentBackEndValue(poParentWindow, "Unit", "Hinging", True, "")

        sGF = GetQuestionCurrentBackEndValue(poParentWindow, "Glass", "Glass", True, "")
        ' "Other" is replaced with the Other Glass answer, so the H-K/Solar test further down sees
        ' the specific glass name.
        If sGF = "Other" Then sGF = GetQuestionCurrentBackEndValue(poParentWindow, "Glass", "Other Glass", True, "")

        '--------------------------
        'INITIALIZE VARIABLES
        '--------------------------
        iPerimeterBasePrice = 0
        iSashPerFt = 0
        iSashBasePrice = 0
        iStilePerFt = 0
        iAddedTopRailPerFt = 0
        iAddedBottomRailPerFt = 0
        iAddedStilePerFt = 0
        iRailAdd = 0
        fGlassW = 0
        fGlassH = 0
        fLeftRailDeduct = 0
        fTopRailDeduct = 0
        fRightRailDeduct = 0
        iRailDeduct = 0
        iSqrFtPrice = 0
        iLinFtPrice = 0
        iSashSqrFtPrice = 0
        iSashLinFtPrice = 0
        fWidth = 0
        fHeight = 0
        sPriceColumn = ""
        sComponent = "Master Unit"
        dblCalcNominalSizeWidth = 0
        dblCalcNominalSizeHts = 0
        fPanelHeight = 0
        fPanelWidth = 0
        sGlassType = ""
        sPanelStyle = ""
        sPanelThickness = ""
        sBackerRail = ""
        dblArea = 0
        dblPerim = 0

        '--------------------------
        'OTHER DIMENSIONS
        '--------------------------

        'IDENTIFY MULTI-SLIDE
        bMultiSlide = CC_IsMultiSlide(poParentWindow)

        ' Width and height are in inches. Everything below divides by 12 for feet or by 144 for
        ' square feet.
        fPanelWidth = oSlabSU.Width()
        fPanelHeight = oSlabSU.Height

        'DETERMINE CALC NOMINAL SIZE FOR PRICING
        dblPerim = (fPanelHeight + fPanelWidth) * 2 / 12
        ' For an 80 by 36 inch panel, the perimeter is (80 + 36) * 2 / 12 ≈ 19.33 feet and the
        ' area is 2880 / 144 = 20 square feet.
        dblArea = fPanelHeight * fPanelWidth / 144

        Dim dimHeadRailThickness As Dimension
        ' When several head rails exist, the last one with the dimension wins. With none, the
        ' width stays 0, which fails every width test below.
        For Each oHeadRail As Window In FindSubUnits(oSlabSU, "Head Rail")
            dimHeadRailThickness = oHeadRail.Dimensions("Overall Rail Width")
            If dimHeadRailThickness IsNot Nothing Then
                fTopRailDeduct = dimHeadRailThickness.Value
            End If
        Next

        Dim dimSillRailThickness As Dimension
        ' The sill rail width goes into fBottomRailPricingPrice. It stays 0 when no sill rail
        ' carries the dimension, and that skips the first bottom rail block.
        For Each oSillRail As Window In FindSubUnits(oSlabSU, "Sill Rail")
            dimSillRailThickness = oSillRail.Dimensions("Overall Rail Width")
            If dimSillRailThickness IsNot Nothing Then
                fBottomRailPricingPrice = dimSillRailThickness.Value
            End If
        Next

        Dim dimLeftStileThickness As Dimension
        ' Like the head rail loop, the last matching left stile wins. A left stile width of 0
        ' later selects Stiles258 in the extruded branch.
        For Each oLeftStile As Window In FindSubUnits(oSlabSU, "Left Stile")
            dimLeftStileThickness = oLeftStile.Dimensions("Overall Stile Width")
            If dimLeftStileThickness IsNot Nothing Then
                fLeftRailDeduct = dimLeftStileThickness.Value
            End If
        Next

        Dim dimRightStileThickness As Dimension
        ' The right stile width only feeds the wide-band test and the narrow deduct test. It never
        ' chooses an extruded stile key.
        For Each oRightStile As Window In FindSubUnits(oSlabSU, "Right Stile")
            dimRightStileThickness = oRightStile.Dimensions("Overall Stile Width")
            If dimRightStileThickness IsNot Nothing Then
                fRightRailDeduct = dimRightStileThickness.Value
            End If
        Next

        'CHECK FOR CUTOUT OR PANEL SELECTION
        oColl = New WindowList
        ' Only the first glass sub-unit's size is read. The area is computed only when both its
        ' sides are positive, after rounding each side to two decimals.
        oColl.AddRange(FindSubUnits(oSlabSU, "Glass"))
        If oColl.Count > 0 Then
            fGlassW = oColl(0).Width
            fGlassH = oColl(0).Height
        End If
        If fGlassW > 0 And fGlassH > 0 Then
            fGlassW = Round(fGlassW, 2)
            fGlassH = Round(fGlassH, 2)
            fCutoutPanelArea = fGlassW * fGlassH / 144
        End If

        'IDENTIFY MULTI-SLIDE
        bMultiSlide = CC_IsMultiSlide(poParentWindow)


        'GRAB THE FIRST CUTOUT PANEL'S DIMENSIONS
        '----------------------------------------
        If bMultiSlide AndAlso oColl.Count > 0 Then
            fGlassW = oColl(0).Width
            fGlassH = oColl(0).Height
        End If

        Dim strPrestigeRailStile As String
        Dim lookupStylePrice As Single = 0.0

        strPrestigeRailStile = "PFStiles"
        'Frame Adder Price
        lookupStylePrice = poParentWindow.LookupPricingAttr(strPrestigeRailStile, "175", "-", "-", iProduct)
        ' The PFStiles per-foot rate is applied to the full panel perimeter in feet.
        iRailAdd = lookupStylePrice * dblPerim
        ' System.Math.Round on a Single rounds to a whole number with midpoints to even, so 4.5
        ' becomes 4 and 5.5 becomes 6.
        iRailAdd = Round(iRailAdd)

        Dim iWideTopRailAdd As Single = 0.0
        Dim iWideRightStileAdd As Single = 0.0
        Dim iWideLeftStileAdd As Single = 0.0
        Dim iWideBottomRailAdd As Single = 0.0
        Dim iTotalWideMemberAdd As Single = 0.0
        Dim dblTopRailamt As Single = 0.0
        Dim dblRightStileamt As Single = 0.0
        Dim dblLeftStileamt As Single = 0.0
        Dim dblBottomRailamt As Single = 0.0


        Dim iGlassAdd As Single = 0
        Dim iTopGlassAdd As Single = 0


        'CREATE WIDE MEMBER STRING
        '--------------------------
        strPrestigeRailStile = "WideStiles6"

        'LOOKUP PRESTIGE RAIL OCMI ADDER PRICE
        '--------------------------------------
        If fTopRailDeduct > 4.594 And fTopRailDeduct < 6.5625 Then
            ' The wide band is strictly between 4.594 and 6.5625 inches. A 5.5 inch head rail
            ' qualifies, but 4.594 or 6.5625 exactly does not. A wide head rail is charged along
            ' the panel width.
            lookupStylePrice = poParentWindow.LookupPricingAttr(strPrestigeRailStile, "175", "-", "-", iProduct)
            iWideTopRailAdd = lookupStylePrice * (fPanelWidth / 12)
        End If

        ''LOOKUP SASH PRESTIGE RAIL OCMI PRICE
        ''--------------------------------------

        If fLeftRailDeduct > 4.594 And fLeftRailDeduct < 6.5625 Then
            lookupStylePrice = poParentWindow.LookupPricingAttr(strPrestigeRailStile, "175", "-", "-", iProduct)
            ' A wide left stile is charged along the panel height.
            iWideLeftStileAdd = lookupStylePrice * (fPanelHeight / 12)
        End If

        ''LOOKUP SASH PRESTIGE RAIL OCMI PRICE
        ''--------------------------------------

        If fRightRailDeduct > 4.594 And fRightRailDeduct < 6.5625 Then
            lookupStylePrice = poParentWindow.LookupPricingAttr(strPrestigeRailStile, "175", "-", "-", iProduct)
            ' A wide right stile is also charged along the panel height, using the same
            ' WideStiles6 rate.
            iWideRightStileAdd = lookupStylePrice * (fPanelHeight / 12)
        End If

        iTotalWideMemberAdd = iWideTopRailAdd + iWideLeftStileAdd + iWideRightStileAdd
        ' The sum is rounded only when it is positive, so a zero sum skips the rounding.
        If iTotalWideMemberAdd > 0 Then iTotalWideMemberAdd = Round(iTotalWideMemberAdd)


        'BOTTOM RAIL    '23-453 Change to look up actual attribute value instead of custom calc
        strPrestigeRailStile = ""
        If fBottomRailPricingPrice <> 0 Then
            ' Sill widths below 13.25 inches use BottomRail13, so a 10 inch sill picks
            ' BottomRail13.
            If fBottomRailPricingPrice < 13.25 And Not fBottomRailPricingPrice = 7.5625 Then
                strPrestigeRailStile = "BottomRail13"
            ElseIf fBottomRailPricingPrice <= 18 And Not fBottomRailPricingPrice = 7.5625 Then
                ' A 15 inch sill falls here and picks BottomRail18. Exactly 7.5625 fails both this
                ' test and the one above, and it is not over 18, so no key is set and no adder is
                ' looked up.
                strPrestigeRailStile = "BottomRail18"
            ElseIf fBottomRailPricingPrice > 18 Then
                strPrestigeRailStile = "BottomRail24"
            End If
            If strPrestigeRailStile <> "" Then
                ' The per-foot rate is added to the panel price as looked up; it is not multiplied
                ' by a length.
                iAddedBottomRailPerFt = poParentWindow.LookupPricingAttr(strPrestigeRailStile, "175", "-", "-", iProduct)
            End If
        End If

        ' Single equality means only a stile width of exactly 2.625 on either side triggers the
        ' deduct. The deduct is looked up once even if both stiles match.
        If fLeftRailDeduct = 2.625 Or fRightRailDeduct = 2.625 Then
            'apply stile different factor
            strPrestigeRailStile = "NarrowStileDeduct"
            'LOOKUP PRESTIGE RAIL OCMI ADDER PRICE
            '--------------------------------------
            iRailDeduct = poParentWindow.LookupPricingAttr(strPrestigeRailStile, "175", "-", "-", iProduct)
        End If

        'REDO PERIM PRICING
        sPerimeterPricing = " "
        sSignificantLabel = GetSUSignificantLabel(oSlabSU)

        'Glass type picks the perimeter multiplier
        If sGF.Contains("H-K") Or sGF.Contains("Solar") Then
            ' Contains is case-sensitive, so only glass names that include "H-K" or "Solar"
            ' exactly select the HK rate. Every other name, including an empty one, uses SGL.
            sPerimeterPricing = "HK"
        Else
            sPerimeterPricing = "SGL"
        End If

        sComp = "TE"

        ' The rate comes from the HK or SGL row under the fixed "TE" column and is charged per
        ' perimeter foot. At 19.33 feet and a rate of 2, the charge is 38.67, which rounds to 39.
        iPerimeterBasePrice = poParentWindow.LookupPricingAttr(sPerimeterPricing, "186", sComp, "-", iProduct)
        iPerimeterBasePrice = dblPerim * iPerimeterBasePrice
        iPerimeterBasePrice = Round(iPerimeterBasePrice)

        ' Only extruded sash adds the frame total. For other materials fTotalFrame stays 0 in the
        ' final sum.
        If sSashMat = "Extruded" Then '22-750

            strPrestigeRailStile = ""

            ' The left stile width alone picks the stile key. 2.625 or less gives Stiles258, up to
            ' 4.625 gives Stiles458, and anything wider gives Stiles6. For example, 3 inches picks
            ' Stiles458.
            If fLeftRailDeduct <= 2.625 Then
                strPrestigeRailStile = "Stiles258"
            ElseIf fLeftRailDeduct <= 4.625 Then
                strPrestigeRailStile = "Stiles458"
            Else
                strPrestigeRailStile = "Stiles6"
            End If

            iSashPerFt = poParentWindow.LookupPricingAttr(strPrestigeRailStile, "176", "-", "-", iProduct)
            iSashPerFt = iSashPerFt * fPanelHeight / 12
            ' For an 80 inch panel at a rate of 5, this is 5 * 80 / 12 ≈ 33.33, which rounds to
            ' 33.
            iSashPerFt = Round(iSashPerFt)

            ' Doubling charges two stile lengths from the single left stile rate, so 33 becomes
            ' 66. The right stile's own width does not change this figure.
            iSashPerFt = iSashPerFt * 2

            ' Each member below picks its own key: WideStiles6 inside the wide band, otherwise
            ' Stiles458.
            If fTopRailDeduct > 4.594 And fTopRailDeduct < 6.5625 Then
                ' A top rail in the wide band uses WideStiles6, and every other width, including
                ' 0, uses Stiles458.
                strPrestigeRailStile = "WideStiles6"
            Else
                strPrestigeRailStile = "Stiles458"
            End If

            '22-814
            'add Left and Right stile length as appropriate fLeftRailDeduct fRightRailDeduct
            'set these varibales above when calculating stile add per foot

            'TOP RAIL
            lookupStylePrice = poParentWindow.LookupPricingAttr(strPrestigeRailStile, "176", "-", "-", iProduct)
            ' The top rail is charged along the panel width, the same length used for the wide
            ' head rail adder.
            iAddedTopRailPerFt = lookupStylePrice * (fPanelWidth / 12)

            'LEFT RAIL
            If fLeftRailDeduct > 4.594 And fLeftRailDeduct < 6.5625 Then
                strPrestigeRailStile = "WideStiles6"
            Else
                strPrestigeRailStile = "Stiles458"
            End If
            lookupStylePrice = poParentWindow.LookupPricingAttr(strPrestigeRailStile, "176", "-", "-", iProduct)
            ' The left stile is charged again here along the panel height, with the key chosen by
            ' its own wide-band test.
            iAddedStilePerFt2 = lookupStylePrice * (fPanelHeight / 12)

            'RIGHT RAIL
            If fRightRailDeduct > 4.594 And fRightRailDeduct < 6.5625 Then
                strPrestigeRailStile = "WideStiles6"
            Else
                strPrestigeRailStile = "Stiles458"
            End If
            lookupStylePrice = poParentWindow.LookupPricingAttr(strPrestigeRailStile, "176", "-", "-", iProduct)
            ' The right stile mirrors the left, with its key chosen from its own width.
            iAddedStilePerFt4 = lookupStylePrice * (fPanelHeight / 12)

            iAddedAllStilePerFt = iAddedTopRailPerFt + iAddedStilePerFt2 + iAddedStilePerFt4
            ' The top rail, left stile and right stile charges are rounded only when their sum is
            ' positive, with midpoints going to even.
            If iAddedAllStilePerFt > 0 Then iAddedAllStilePerFt = Round(iAddedAllStilePerFt)

            'BOTTOM RAIL    '23-453 Change to look up actual attribute value instead of custom calc
            strPrestigeRailStile = ""
            If fBottomRailPricingPrice < 13.25 And Not fBottomRailPricingPrice = 7.5625 Then
                ' Unlike the first bottom rail block, a zero sill width lands here because 0 is
                ' less than 13.25, so BottomRail13 is still charged.
                strPrestigeRailStile = "BottomRail13"
            ElseIf fBottomRailPricingPrice <= 18 And Not fBottomRailPricingPrice = 7.5625 Then
                strPrestigeRailStile = "BottomRail18"
            ElseIf fBottomRailPricingPrice > 18 Then
                strPrestigeRailStile = "BottomRail24"
            Else
                ' Exactly 7.5625, which both tests above exclude, ends here and picks BottomRail7.
                ' Every sill width therefore gets a key in this branch.
                strPrestigeRailStile = "BottomRail7"
            End If


            If strPrestigeRailStile <> "" Then
                Dim dblBottomLength As Single = 0
                dblBottomLength = fPanelWidth / 12
                iAddedAllRailPerFt = poParentWindow.LookupPricingAttr(strPrestigeRailStile, "176", "-", "-", iProduct)
                ' The bottom rail rate is charged along the panel width in feet and is not
                ' rounded.
                iAddedAllRailPerFt = iAddedAllRailPerFt * dblBottomLength
            End If


            ' The frame total is the doubled stile charge plus the top, left and right member
            ' charges plus the bottom rail charge.
            fTotalFrame = iSashPerFt + iAddedAllStilePerFt + iAddedAllRailPerFt
        End If

        'CALCULATE SELECTIONS
        fPanelPrice = iRailAdd + iTotalWideMemberAdd + iAddedBottomRailPerFt + iPerimeterBasePrice + fTotalFrame - iRailDeduct

        ' The result is the rounded PFStiles adder plus the rounded wide-member adder, the raw
        ' bottom rail rate, the rounded perimeter charge and the frame total, minus the
        ' narrow-stile deduct. No further rounding is applied.
        OversizedDoorPanelPrice = fPanelPrice

    End Function


End Class
