' Computes casement glass base prices from price-book lookups keyed by series, option and
' attribute. Pricing_NewCSBasePrice climbs from a glass sub-unit to its top assembly and reads
' that assembly's type flags and answers. It then prices the unit one of two ways: by a cubic in
' width plus height, or on the older path by a dimension table with a special-price floor. After
' that it adds per-square-foot glass cost and, for venting units, screen and venting charges.
' Pricing_GetMultWideCasementPricingByFormula prices a run of several casements together, calls
' Pricing_NewCSBasePrice for the standard-sizing figure when the 2015 pricing applies, and reports
' through a ByRef flag whether a multi-wide price was found. Both pass m_iPriceBookID to every
' lookup, so all figures come from one price book.
Imports TormeVex
Imports System.Math
Imports WeltaRia
Imports WeltaRia.Data
Imports System.Web.Script.Serialization
Imports ZALDETIA.PKFiles


Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Pricing Functions"
    ''' <summary>
    ''' Returns a price rounded up to a whole unit. Flags and answers are read from the root
    ''' assembly, while width, height and series come from oGlassSU itself, so a caller may pass a
    ''' nested sub-unit or the assembly.
    ''' </summary>
    Public Shared Function Pricing_NewCSBasePrice(ByVal ocommon As VSACommon, ByVal oGlassSU As Window, ByVal m_iPriceBookID As Integer) As Single

        Dim oAssemblySU As Window = Nothing
        Dim bRunNewCSBaseWithOldMethod As Boolean = False
        Dim bIsCasementAwningPicture As Boolean = False
        Dim bIsCasementAwningTransom As Boolean = Nothing
        Dim bIsDirectSet As Boolean = False
        Dim bIsVistaLuxe As Boolean = False
        Dim bIsVistaLuxeDirectSet As Boolean = False
        Dim bIsOversizedCsPricedAsPicture As Boolean = Nothing
        Dim iPricingReturnCode As PricingReturnCodes = Nothing
        Dim fSpecialGlassPrice As Single = 0
        Dim fVenting As Single = 0
        Dim sSearchSeries As String = Nothing
        Dim sSearchOption As String = Nothing
        Dim sAttr As String = Nothing
        Dim fSizeAttr1 As Single = 0
        Dim fSizeAttr3 As Single = 0
        Dim fSizeAttr1A As Single = Nothing
        Dim fSizeAttr2A As Single = Nothing
        Dim fAttr3What As Single = 0
        Dim fWhatSize As Single = 0
        Dim fAdj As Single = 0
        Dim oSelectedSubUnit As Window
        Dim oGlassSubWindowset As Window
        Dim dArea As Double

        Dim fGlassBasePrice As Single = 0
        Dim fGlassCost As Single = 0

        ' The passed window is kept for sizing before oAssemblySU is walked up; a ParentWindow of
        ' Nothing marks the top.
        oAssemblySU = oGlassSU
        oGlassSubWindowset = oAssemblySU
        Do Until oAssemblySU.ParentWindow Is Nothing
            oAssemblySU = oAssemblySU.ParentWindow
        Loop

        bIsVistaLuxe = CC_IsVistaLuxe(oAssemblySU)
        bIsCasementAwningPicture = CC_IsCasementAwningPicture(oAssemblySU)
        bIsCasementAwningTransom = CC_IsCasementAwningTransom(oAssemblySU)
        bIsDirectSet = CC_IsDirectSet(oAssemblySU)
        bIsVistaLuxeDirectSet = CC_IsVistaLuxeDirectSet(oAssemblySU)
        bIsOversizedCsPricedAsPicture = CC_IsOversizedCsPricedAsPicture(oAssemblySU)
        bRunNewCSBaseWithOldMethod = CC_RunNewCSBaseWithOldMethod(oAssemblySU)

        ' Hinging and screen answers are read from the root assembly and are used only at the
        ' venting stage near the end.
        Dim sHinging As String = GetQuestionCurrentBackEndValue(oAssemblySU, "Unit", "Hinging", True, "")
        Dim sFullScreenExtrusion As String = GetQuestionCurrentBackEndValue(oAssemblySU, "Hardware-Accessories", "Screen", True, "")
        ' If several sub-units contain "Glass", the last one wins. If none does, the empty New
        ' Window is used, so thickness and glass size come from a window with default dimensions.
        Dim oGlassSubWindow As New Window
        For Each oSelectedSubUnit In oAssemblySU.SubUnits
            If oSelectedSubUnit.SubUnitName.Contains("Glass") Then
                oGlassSubWindow = oSelectedSubUnit
            End If
        Next
        Dim sSeries As String = oGlassSubWindowset.SeriesName
        sSearchSeries = ""
        sSearchOption = ""
        sAttr = ""

        ' The "size" is width plus height, not an area, even though it is also stored in dArea.
        ' For example, 30 by 60 gives 90, and every range band and polynomial term uses this sum.
        fSizeAttr1 = oGlassSubWindowset.Width + oGlassSubWindowset.Height
        sSearchSeries = sSeries
        dArea = fSizeAttr1

        ' The newer path picks a range band and evaluates a cubic. The older path uses the series'
        ' dimension table and may compute a special price that acts as a floor further down.
        If bRunNewCSBaseWithOldMethod = False Then
            If bIsDirectSet = False And bIsVistaLuxeDirectSet = False Then
                ' Non-direct-set bands use table "1751". The bounds are strict, so a sum of
                ' exactly 90 falls in Range3, not Range2, and anything from 160 up is Range8.
                If fSizeAttr1 < 70 Then
                    sSearchOption = "Range1"
                ElseIf fSizeAttr1 < 90 Then
                    sSearchOption = "Range2"
                ElseIf fSizeAttr1 < 110 Then
                    sSearchOption = "Range3"
                ElseIf fSizeAttr1 < 120 Then
                    sSearchOption = "Range4"
                ElseIf fSizeAttr1 < 130 Then
                    sSearchOption = "Range5"
                ElseIf fSizeAttr1 < 136 Then
                    sSearchOption = "Range6"
                ElseIf fSizeAttr1 < 160 Then
                    sSearchOption = "Range7"
                Else
                    sSearchOption = "Range8"
                End If

                sAttr = "UIcharge1"
                fSizeAttr1A = oAssemblySU.LookupPricingAttr(sSearchSeries, "1751", sSearchOption, sAttr, m_iPriceBookID)
                sAttr = "UIcharge2"
                fSizeAttr2A = oAssemblySU.LookupPricingAttr(sSearchSeries, "1751", sSearchOption, sAttr, m_iPriceBookID)
                sAttr = "UIcharge3"
                fSizeAttr3 = oAssemblySU.LookupPricingAttr(sSearchSeries, "1751", sSearchOption, sAttr, m_iPriceBookID)
                sAttr = "Adjustment"
                fAdj = oAssemblySU.LookupPricingAttr(sSearchSeries, "1751", sSearchOption, sAttr, m_iPriceBookID)
            Else
                ' Direct-set units use smaller, finer bands against table "1752". For example, a
                ' sum of 65 gives Range3, and 110 or more gives Range6.
                If fSizeAttr1 < 50 Then
                    sSearchOption = "Range1"
                ElseIf fSizeAttr1 < 60 Then
                    sSearchOption = "Range2"
                ElseIf fSizeAttr1 < 70 Then
                    sSearchOption = "Range3"
                ElseIf fSizeAttr1 < 90 Then
                    sSearchOption = "Range4"
                ElseIf fSizeAttr1 < 110 Then
                    sSearchOption = "Range5"
                Else
                    sSearchOption = "Range6"
                End If

                ' Ultra Series direct sets have separate rows per frame style. A frame type
                ' containing Beveled or OGEE looks up "Ultra Series-BDS", and any other looks up
                ' "Ultra Series-DS". The frame answer is read from the passed window, not the
                ' root.
                If sSeries = "Ultra Series" Then

                    Dim sFrameType As String = GetQuestionCurrentBackEndValue(oGlassSubWindowset, "Unit", "Frame Type", True, "")
                    If sFrameType.Contains("Beveled") Or sFrameType.Contains("OGEE") Then
                        sSearchSeries = sSearchSeries & "-BDS"
                    Else
                        sSearchSeries = sSearchSeries & "-DS"
                    End If
                End If

                sAttr = "UIcharge1"
                fSizeAttr1A = oAssemblySU.LookupPricingAttr(sSearchSeries, "1752", sSearchOption, sAttr, m_iPriceBookID)
                sAttr = "UIcharge2"
                fSizeAttr2A = oAssemblySU.LookupPricingAttr(sSearchSeries, "1752", sSearchOption, sAttr, m_iPriceBookID)
                sAttr = "UIcharge3"
                fSizeAttr3 = oAssemblySU.LookupPricingAttr(sSearchSeries, "1752", sSearchOption, sAttr, m_iPriceBookID)
                sAttr = "Adjustment"
                fAdj = oAssemblySU.LookupPricingAttr(sSearchSeries, "1752", sSearchOption, sAttr, m_iPriceBookID)
            End If

            ' Cubic in the width-plus-height sum s: UIcharge1·s³ + UIcharge2·s² + UIcharge3·s +
            ' Adjustment. With s = 90 and coefficients 0.0001, 0.01, 1 and 20, this gives 72.9 +
            ' 81 + 90 + 20 = 263.9.
            fGlassBasePrice = (fSizeAttr1A * dArea ^ 3 + fSizeAttr2A * dArea ^ 2 + fSizeAttr3 * fSizeAttr1 + fAdj)

        Else

            ' Only the Ultra Series and the VistaLuxe Collection set fSpecialGlassPrice on this
            ' path; any other series leaves it at 0.
            If sSeries = "Ultra Series" Then
                sSearchOption = "1Wide"

                sAttr = "UIcharge1"
                fSizeAttr1A = oAssemblySU.LookupPricingAttr(sSearchSeries, "623", sSearchOption, sAttr, m_iPriceBookID)
                sAttr = "UIcharge2"
                fSizeAttr2A = oAssemblySU.LookupPricingAttr(sSearchSeries, "623", sSearchOption, sAttr, m_iPriceBookID)
                sAttr = "UIcharge3"
                ' Heights above 84 up to and including 96 use the UIcharge3standard8ft coefficient
                ' instead; a height of exactly 84 keeps UIcharge3.
                If oGlassSubWindowset.Height > 84 And oGlassSubWindowset.Height <= 96 Then
                    sAttr = "UIcharge3standard8ft"
                End If
                fSizeAttr3 = oAssemblySU.LookupPricingAttr(sSearchSeries, "623", sSearchOption, sAttr, m_iPriceBookID)
                sAttr = "Adjustment"
                fAdj = oAssemblySU.LookupPricingAttr(sSearchSeries, "623", sSearchOption, sAttr, m_iPriceBookID)
                fSpecialGlassPrice = (fSizeAttr1A * dArea ^ 3 + fSizeAttr2A * dArea ^ 2 + fSizeAttr3 * fSizeAttr1 + fAdj)

            ElseIf sSeries = "VistaLuxe Collection" Then

                ' VistaLuxe builds the special price as cost plus margins. The steps are a linear
                ' dimension cost, glass cost, an SG&A gross-up, unit and glass markups, a
                ' size-based buffer, then a dealer-discount gross-up. The coefficients come from
                ' the "StatCS" and "DealerDiscount" rows of table "611", plus the "STAT" dimension
                ' table.
                Dim dGlassPricingAddonAmount1, dGlassPricingAddonAmount2 As Single
                dGlassPricingAddonAmount1 = 0
                dGlassPricingAddonAmount2 = 0

                Dim dAverageDimensionCost, dGlassBaseCost As Single
                dAverageDimensionCost = 0
                dGlassBaseCost = 0

                Dim dItemBaseCost, dSGA, dFIB, dGlassBaseGMcost As Single
                dItemBaseCost = 0
                dSGA = 0
                dFIB = 0
                dGlassBaseGMcost = 0

                Dim dUnitMarkup, dGlassMarkup, dUnitMarkupCost As Single
                dUnitMarkup = 0
                dGlassMarkup = 0
                dUnitMarkupCost = 0

                Dim dBufferPercentage, dUnitBufferCost, dTotalCostBeforeDiscount As Single
                dBufferPercentage = 0
                dUnitBufferCost = 0
                dTotalCostBeforeDiscount = 0

                Dim dDiscount As Single
                dDiscount = 0

                sSearchOption = "AddonAmount1"
                dGlassPricingAddonAmount1 = oAssemblySU.LookupPricingAttr("StatCS", "611", sSearchOption, "-", m_iPriceBookID)


                sSearchOption = "AddonAmount2"
                dGlassPricingAddonAmount2 = oAssemblySU.LookupPricingAttr("StatCS", "611", sSearchOption, "-", m_iPriceBookID)

                'Calculate the Average Dimension Cost which is linearly calculated
                dAverageDimensionCost = ((fSizeAttr1 * dGlassPricingAddonAmount1) + dGlassPricingAddonAmount2)

                'Calculate Glass Base Cost
                If oAssemblySU.glass.Count <> 0 AndAlso oAssemblySU.glass(0) IsNot Nothing Then dGlassBaseCost = CustomValue("CalculateGlassBaseCost", ocommon, oGlassSubWindow)

                'Calculate Item Base Cost
                dItemBaseCost = dAverageDimensionCost + dGlassBaseCost

                'SG&A cost calculation based on Item Base Cost
                sSearchOption = "SGA"
                dSGA = oAssemblySU.LookupPricingAttr("StatCS", "611", sSearchOption, "-", m_iPriceBookID)
                ' Grossing up by 1/(1 − SGA) makes SG&A a share of the resulting figure. An item
                ' cost of 100 with SGA 0.2 gives 125, so dGlassBaseGMcost is 25. SGA must stay
                ' below 1 for a finite, positive result.
                dFIB = dItemBaseCost / (1 - dSGA)
                dGlassBaseGMcost = dFIB - dItemBaseCost

                'Markup cost is Nothing but additional amount we will add to Base Input cost
                '1. Unit Markup ('UnitMarkup' value) * Base Input Cost
                sSearchOption = "UnitMarkup"
                dUnitMarkup = oAssemblySU.LookupPricingAttr("StatCS", "611", sSearchOption, "-", m_iPriceBookID)
                ' Unit markup is charged on the dimension cost alone, not on the glass cost, which
                ' gets its own markup next.
                dUnitMarkupCost = dAverageDimensionCost * dUnitMarkup

                '2. GlassMarkup ('GlassMarkup' value) * Glass Base Cost
                sSearchOption = "GlassMarkup"
                dGlassMarkup = oAssemblySU.LookupPricingAttr("StatCS", "611", sSearchOption, "-", m_iPriceBookID)
                ' fGlassCost is set only on this VistaLuxe path and feeds only the total below;
                ' the returned price does not include it directly.
                fGlassCost = dGlassBaseCost * dGlassMarkup


                '3. System Buffer ('STAT' section lookup based on Average Dimension) * Base Input Cost
                dBufferPercentage = oAssemblySU.DataAccess.LookupPricingDim("STAT", "80", fSizeAttr1, 0, iPricingReturnCode, m_iPriceBookID)
                ' The buffer is a rate read from the "STAT" dimension table at the
                ' width-plus-height sum, and it is applied to the dimension cost only.
                dUnitBufferCost = dBufferPercentage * dAverageDimensionCost

                '1) Total Cost Before Dealer Discount - Is the summation of Base Input Cost, Cost Built Up Cost, Unit Markup Cost, Glass Markup Cost and System buffer cost
                dTotalCostBeforeDiscount = dItemBaseCost + dGlassBaseGMcost + dUnitMarkupCost + fGlassCost + dUnitBufferCost

                '2) Dealer Discount
                dDiscount = oAssemblySU.LookupPricingAttr("DealerDiscount", "611", "-", "-", m_iPriceBookID)
                ' This uses the same gross-up as SG&A. A total of 90 with a 0.1 discount gives
                ' 100, so applying the dealer discount to 100 returns the pre-discount total.
                fSpecialGlassPrice = dTotalCostBeforeDiscount / (1 - dDiscount)

            End If

            ' On the older path the base always comes from the series' "85" dimension table at the
            ' size sum, whatever the series. The special price computed above is used only in the
            ' floor check below.
            fGlassBasePrice = oAssemblySU.DataAccess.LookupPricingDim(sSearchSeries, "85", fSizeAttr1, 0, iPricingReturnCode, m_iPriceBookID)

        End If

        '****************************************************
        'This is Glass
        'Calculate thickness % pricing adjustments
        Dim bThicknessIsMultiple As Object
        bThicknessIsMultiple = False

        fWhatSize = 0.01
        Dim sThickness As Object = CustomString("CalculateStandardUnitGlassBaseThickness", ocommon, oGlassSubWindow)
        Dim fThicknessWidth, fThicknesHeight As Single
        fThicknessWidth = SharedLibrary.MathHelpers.Round(oGlassSubWindow.Width, 0.0001, GeneralMath.RoundDirection.ToNearestValue)
        fThicknesHeight = SharedLibrary.MathHelpers.Round(oGlassSubWindow.Height, 0.0001, GeneralMath.RoundDirection.ToNearestValue)
        ' Thickness spellings are normalized before lookup: "3" and "3.1" become "3.0", "4.7" is
        ' priced as "5.7", and "8" becomes "8.0".
        If sThickness = "3.1" Or sThickness = "3" Then sThickness = "3.0"
        If sThickness = "4.7" Then sThickness = "5.7"
        If sThickness = "8" Then sThickness = "8.0"
        ' Thicknesses 5.7 and 8.0 round each dimension up to the next multiple of 2 inches; all
        ' other thicknesses round up to the next whole inch.
        Select Case sThickness
            Case "4.7", "5.7", "8.0"
                bThicknessIsMultiple = True
        End Select
        If Not bThicknessIsMultiple Then
            ' The rounded inches are multiplied and divided by 144 to give square feet. For
            ' example, 23.2 by 35.5 rounds to 24 by 36, giving 6 sq ft. Under the multiple-of-2
            ' rule, 22.5 by 35.5 also becomes 24 by 36.
            fWhatSize = GeneralMath.Round(fThicknessWidth, 1, GeneralMath.RoundDirection.ToHigherValue) * GeneralMath.Round(fThicknesHeight, 1, GeneralMath.RoundDirection.ToHigherValue) / 144
        Else
            fWhatSize = GeneralMath.Round(fThicknessWidth, 2, GeneralMath.RoundDirection.ToHigherValue) * GeneralMath.Round(fThicknesHeight, 2, GeneralMath.RoundDirection.ToHigherValue) / 144
        End If
        'Set the min size for everthing since that is the smallest price.
        If fWhatSize < 3 And fWhatSize > 0.01 Then
            ' Any pane under 3 sq ft is charged as 3. A size of 0.01 or less, such as 0 from a
            ' window with no dimensions, is left as it is.
            fWhatSize = 3
        End If
        fWhatSize = GeneralMath.Round(fWhatSize, 0.001F, GeneralMath.RoundDirection.ToNearestValue)

        ' Only 8.0 glass has size tiers: 50, 60 and 70 sq ft and above each select their own row.
        ' Smaller 8.0 panes and all other thicknesses use "-".
        Dim sThickLookup As String = "-"
        Select Case sThickness
            Case "8.0"
                If fWhatSize >= 70 Then
                    sThickLookup = "70"
                ElseIf fWhatSize >= 60 Then
                    sThickLookup = "60"
                ElseIf fWhatSize >= 50 Then
                    sThickLookup = "50"
                End If
        End Select
        ' Non-direct-set units take glass cost from "1751" and may add venting. Direct sets use
        ' "1752" and never get venting or screen charges.
        If Not bIsDirectSet And Not bIsVistaLuxeDirectSet Then
            Dim fPriceVal1752 As Object = oAssemblySU.LookupPricingAttr("Glass", "1751", sThickness, sThickLookup, m_iPriceBookID)
            ' Glass cost per square foot times the billed area is rounded up to 0.05 before being
            ' added. For example, 6 sq ft at 4.33 is 25.98, which is added as 26.00.
            fGlassBasePrice = fGlassBasePrice + SharedLibrary.MathHelpers.Round(fWhatSize * fPriceVal1752, 0.05, GeneralMath.RoundDirection.ToHigherValue)

            If bRunNewCSBaseWithOldMethod Then
                ' This is the older path's floor. If the table-plus-glass base is more than 2%
                ' below the special price, the special price replaces it. For example, 97 against
                ' 100 is −3% and becomes 100, while 99 against 100 stays 99.
                If ((fGlassBasePrice - fSpecialGlassPrice) / fSpecialGlassPrice) < -0.02 Then fGlassBasePrice = fSpecialGlassPrice
            End If

            ' Picture, transom, and non-VistaLuxe oversized-priced-as-picture units get no charges
            ' here, so fVenting and fAttr3What stay 0 for them. The screen price is computed from
            ' the passed window, and the venting charge comes from the series' "623" row.
            If Not bIsCasementAwningPicture And Not bIsCasementAwningTransom And Not (bIsOversizedCsPricedAsPicture And Not bIsVistaLuxe) Then
                fVenting = CustomValue("ReturnScreenPriceByFormula", ocommon, oGlassSubWindowset)
                sSearchOption = "Venting"
                sThickLookup = "-"
                fAttr3What = oAssemblySU.LookupPricingAttr(sSearchSeries, "623", sSearchOption, sThickLookup, m_iPriceBookID)
            End If
            ' VistaLuxe units with hinging "S" get neither charge. Otherwise the venting charge is
            ' added, and the screen price is added unless a VistaLuxe unit chose one of the two
            ' no-screen answers.
            If Not (bIsVistaLuxe And sHinging = "S") Then

                fGlassBasePrice += fAttr3What

                If bIsVistaLuxe = False Or (bIsVistaLuxe = True And Not (sFullScreenExtrusion = "No Screen" Or sFullScreenExtrusion = "No Screen - No Prep")) Then
                    fGlassBasePrice += fVenting
                End If


            End If
        Else
            Dim fPriceVal1752 As Object = oAssemblySU.LookupPricingAttr("Glass", "1752", sThickness, sThickLookup, m_iPriceBookID)
            fGlassBasePrice = fGlassBasePrice + SharedLibrary.MathHelpers.Round(fWhatSize * fPriceVal1752, 0.05, GeneralMath.RoundDirection.ToHigherValue)
        End If
        'Round the new Price
        fGlassBasePrice = SharedLibrary.MathHelpers.Round(fGlassBasePrice, 1, GeneralMath.RoundDirection.ToHigherValue)

        ' The value returned here has already been rounded up to a whole unit, so 263.9 comes back
        ' as 264.
        Return fGlassBasePrice

    End Function

    ''' <summary>
    ''' Returns a multi-wide casement adjustment for a run of windows and sets
    ''' bMultiWidePricingFound. The amount is returned only for the first window in the run, so the
    ''' run is charged once.
    ''' </summary>
    Public Shared Function Pricing_GetMultWideCasementPricingByFormula(ByVal oWS As Windowset, ByVal oW As Window, ByVal m_iPriceBookID As Integer, Optional ByRef bMultiWidePricingFound As Boolean = False) As Single


        ' The flag is reset on entry, so every path that does not confirm a price below leaves it
        ' False.
        bMultiWidePricingFound = False

        Dim sSpecialFrameType As String = GetQuestionCurrentBackEndValue(oW, "Unit", "Nominal Size", False, "")

        Dim iNoStats As Object = CustomValue("ReturnNumberStatCSMultiWide", Nothing, oW)
        Dim iNoVents As Object = CustomValue("ReturnNumberVentingCSMultiWide", Nothing, oW)
        Dim bIs2011Catalog As Boolean = CC_Is2011Catalog(oW)
        Dim bCSPricing2015 As Boolean = False
        ' Price book 6 never uses the 2015 pricing; for other books, CC_RunNewCSBase decides.
        If m_iPriceBookID <> 6 Then bCSPricing2015 = CC_RunNewCSBase(oW)
        Dim bIsSpecialGeo As Boolean = CC_IsSpecialGeo(oW)
        Dim bIsCasement As Boolean = CC_IsCasement(oW)
        Dim bIsRadiusHead As Boolean = CC_IsRadiusHead(oW)
        Dim oWL As WindowList = CreateMultiWideWindowList(oW.ParentWindowset, oW)
        Dim oCO As VSACommon = oW.ParentCommon
        Dim fNewBaseStandardSizingUnitPrice As Single = 0
        Dim fNumberWide As Single = 0
        Dim fPrice As Single

        ' The "Number Wide" layout answer is read only when the parent windowset and that question
        ' exist; otherwise fNumberWide stays 0, which affects the screen factor below. From price
        ' book 8 on, the actual list count replaces it.
        If Not oW.ParentWindowset Is Nothing Then
            If Not (oW.ParentWindowset.LayoutQuestions("Number Wide") Is Nothing) Then
                fNumberWide = oW.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
            End If
        End If
        If m_iPriceBookID >= 8 Then
            fNumberWide = oWL.Count
        End If

        ' Single windows and special geometries get no multi-wide price. The function then returns
        ' 0, the VB default for an unassigned result, with the flag False.
        If oWL.Count > 1 AndAlso bIsSpecialGeo = False Then

            Dim fMWItemSizeMultiWide As Single
            Dim fMWItemSizeMultiWideSingleHeight As Single

            ' Totals across the whole list are gathered only for windowset-type products, and they
            ' are used only for radius heads below.
            If oW.BaseProductType = ProductTypes.windowset Then
                GetTotalWindowListWidthHeight(oWL, fMWItemSizeMultiWide, fMWItemSizeMultiWideSingleHeight)
            Else
                fMWItemSizeMultiWide = oW.Width
                fMWItemSizeMultiWideSingleHeight = oW.Height
            End If

            ' The formula covers only windows up to 36 wide and 84 high. Larger ones fall through
            ' with a 0 result and the flag False.
            If oW.Width <= 36 And oW.Height <= 84 Then

                Dim sSearchOption As String = ""
                Dim oPW As Window = oW
                Dim oSearchW As Window = oW
                Dim sSearchSeries As String = oW.SeriesName
                ' The option key is the count plus "Wide", such as "3Wide" for three windows,
                ' which selects the multi-wide coefficient row in table "623".
                Dim sSItem As Object = oWL.Count & "Wide"
                Dim sSearchAttr As String = "-"
                Dim sAttr As String = "-"
                Dim fNewBaseCasementPricea1 As Single = 0
                Dim fNewBaseCasementPricea2 As Single = 0
                Dim fNewBaseCasementPricea3 As Single = 0
                Dim fAdj As Single = 0
                Dim fNewBaseCasementPrice As Single = 0
                Dim fItemSize As Single = 0
                Dim vNextLargestBSWidth As Object = CustomValue("GetNextLargestBSWidth", Nothing, oPW)
                Dim vNextLargestBSHeight As Object = CustomValue("GetNextLargestBSHeight", Nothing, oPW)
                fItemSize = oW.Width + oW.Height
                ' Radius heads rebuild the list from oWS and use the list's combined single height
                ' in place of the window's own height. If the rebuilt list holds one window, the
                ' earlier totals are kept.
                If bIsRadiusHead Then
                    Dim fRepW As Single = 0
                    oWL = CreateMultiWideWindowList(oWS, oW)
                    If oWL.Count > 1 Then GetTotalWindowListWidthHeight(oWL, fMWItemSizeMultiWide, fMWItemSizeMultiWideSingleHeight)
                    fItemSize = oW.Width + fMWItemSizeMultiWideSingleHeight
                End If
                ' The size is capped at 108, so the cubic is never evaluated beyond that sum. For
                ' example, 30 + 84 = 114 is priced as 108.
                If fItemSize > 108 Then fItemSize = 108
                Dim dArea As Double = fItemSize
                Dim dAdd As Double = 3
                Dim dPower2 As Double = 2
                Dim fAdd1 As Double = dArea ^ dAdd
                Dim fAdd2 As Double = dArea ^ dPower2
                sAttr = "UIcharge1"
                fNewBaseCasementPricea1 = oW.LookupPricingAttr(sSearchSeries, "623", sSItem, sAttr, m_iPriceBookID)
                sAttr = "UIcharge2"
                fNewBaseCasementPricea2 = oPW.LookupPricingAttr(sSearchSeries, "623", sSItem, sAttr, m_iPriceBookID)
                sAttr = "UIcharge3"
                fNewBaseCasementPricea3 = oPW.LookupPricingAttr(sSearchSeries, "623", sSItem, sAttr, m_iPriceBookID)
                sAttr = "Adjustment"
                fAdj = oPW.LookupPricingAttr(sSearchSeries, "623", sSItem, sAttr, m_iPriceBookID)

                ' This is the same cubic form as in Pricing_NewCSBasePrice, with the size being
                ' the single window's width plus height (capped at 108).
                fNewBaseCasementPrice = (fNewBaseCasementPricea1 * fAdd1 + fNewBaseCasementPricea2 * fAdd2 + fNewBaseCasementPricea3 * fItemSize + fAdj)

                'Negative choices are just not possible.
                If fNewBaseCasementPrice < 0 Then
                    fNewBaseCasementPrice = 0
                End If

                'But, if it is not 0, we need to round it.
                If fNewBaseCasementPrice <> 0 Then
                    fNewBaseCasementPrice = SharedLibrary.MathHelpers.Round(fNewBaseCasementPrice, 1, GeneralMath.RoundDirection.ToNearestValue)
                End If
                fPrice = fNewBaseCasementPrice

                If bCSPricing2015 Then

                    ' Passes oW itself, so Pricing_NewCSBasePrice reads flags from oW's root but
                    ' sizes by oW.
                    fNewBaseStandardSizingUnitPrice = Pricing_NewCSBasePrice(oCO, oSearchW, m_iPriceBookID)

                    'Do the multiwide conversion
                    fNewBaseStandardSizingUnitPrice = fNewBaseStandardSizingUnitPrice * oWL.Count
                    fNewBaseCasementPrice = fNewBaseCasementPrice * oWL.Count
                    ' Both per-window prices are scaled by the count, and the multi-wide total is
                    ' subtracted, so the result is the difference. For example, standard 400 and
                    ' multi-wide 350 for two wide gives 800 − 700 = 100.
                    fNewBaseStandardSizingUnitPrice = fNewBaseStandardSizingUnitPrice - fNewBaseCasementPrice
                    Dim bIsCasementAwningPicture As Boolean = CC_IsCasementAwningPicture(oW)
                    Dim bIsCasementAwningTransom As Boolean = CC_IsCasementAwningTransom(oW)

                    'taking out multiwide vent since we decided it would not be charged for the second wide at 4/24/2015
                    If fNumberWide > 2 And bIsCasementAwningPicture = False And bIsCasementAwningTransom = False Then
                        ' With more than two wide, one screen-plus-venting charge is removed for
                        ' each window beyond the second; four wide, for example, subtracts two of
                        ' them.
                        Dim fNumberOfVentsAdditional As Object = fNumberWide - 2
                        Dim fScreenCost As Object = CustomValue("ReturnScreenPriceByFormula", Nothing, oW)
                        Dim fVentingCost As Object = oPW.LookupPricingAttr(sSearchSeries, "623", "Venting", "-", m_iPriceBookID)
                        fNewBaseStandardSizingUnitPrice = fNewBaseStandardSizingUnitPrice - (fNumberOfVentsAdditional * (fScreenCost + fVentingCost))

                    End If
                Else
                    ' Without 2015 pricing, the standard price is the "1Wide" cubic at the same
                    ' capped size, rounded to the nearest whole unit before scaling.
                    Dim fOneWideCasementPricea1 As Single = 0
                    Dim fOneWideCasementPricea2 As Single = 0
                    Dim fOneWideCasementPricea3 As Single = 0
                    Dim fOneWideAdj As Single = 0
                    sSItem = "1Wide"
                    sAttr = "-"
                    sAttr = "UIcharge1"
                    fOneWideCasementPricea1 = oPW.LookupPricingAttr(sSearchSeries, "623", sSItem, sAttr, m_iPriceBookID)
                    sAttr = "UIcharge2"
                    fOneWideCasementPricea2 = oPW.LookupPricingAttr(sSearchSeries, "623", sSItem, sAttr, m_iPriceBookID)
                    sAttr = "UIcharge3"
                    fOneWideCasementPricea3 = oPW.LookupPricingAttr(sSearchSeries, "623", sSItem, sAttr, m_iPriceBookID)
                    sAttr = "Adjustment"
                    fOneWideAdj = oPW.LookupPricingAttr(sSearchSeries, "623", sSItem, sAttr, m_iPriceBookID)

                    dArea = fItemSize
                    dAdd = 3
                    dPower2 = 2
                    fAdd1 = dArea ^ dAdd
                    fAdd2 = dArea ^ dPower2
                    fNewBaseStandardSizingUnitPrice = (fOneWideCasementPricea1 * fAdd1 + fOneWideCasementPricea2 * fAdd2 + fOneWideCasementPricea3 * fItemSize + fOneWideAdj)
                    fNewBaseStandardSizingUnitPrice = SharedLibrary.MathHelpers.Round(fNewBaseStandardSizingUnitPrice, 1, GeneralMath.RoundDirection.ToNearestValue)

                    'Do the multiwide conversion
                    fNewBaseStandardSizingUnitPrice = fNewBaseStandardSizingUnitPrice * oWL.Count
                    fNewBaseCasementPrice = fNewBaseCasementPrice * oWL.Count
                    fNewBaseStandardSizingUnitPrice = fNewBaseStandardSizingUnitPrice - fNewBaseCasementPrice

                    'Screen Adjustment for both Wides
                    Dim fScreenAdjustmentFor2Wides As Single = 0
                    Dim fScreenAdjustmentFor2Wides_WindowFraming_Screen As Single = 0
                    Dim fScreenFactor As Single = 0
                    fScreenAdjustmentFor2Wides = CustomValue("ReturnScreenPriceByFormula", Nothing, oW)
                    ' Casements get a factor of 1 for one wide and 2 for two or more. An
                    ' fNumberWide of 0 (no answer) or a value between 1 and 2 gives 0, which drops
                    ' both screen and venting. Non-casements always use 1.
                    If bIsCasement Then
                        If fNumberWide = 1 Then
                            fScreenFactor = 1
                        ElseIf fNumberWide >= 2 Then
                            fScreenFactor = 2
                        ElseIf fNumberWide >= 2 And iNoVents > 1 Then
                            fScreenFactor = 2
                        End If
                    Else
                        fScreenFactor = 1
                    End If
                    fScreenAdjustmentFor2Wides = fScreenAdjustmentFor2Wides * fScreenFactor

                    'Venting
                    Dim sVentingBackend As String = "Venting"
                    ' The venting row is looked up under the series name, replacing the "Venting"
                    ' initial value, with "Venting" as the option key.
                    sVentingBackend = sSearchSeries
                    sSItem = "Venting"
                    sAttr = "-"
                    fScreenAdjustmentFor2Wides_WindowFraming_Screen = oPW.LookupPricingAttr(sVentingBackend, "623", sSItem, sAttr, m_iPriceBookID)
                    fScreenAdjustmentFor2Wides_WindowFraming_Screen = fScreenAdjustmentFor2Wides_WindowFraming_Screen * fScreenFactor
                    fNewBaseStandardSizingUnitPrice = fNewBaseStandardSizingUnitPrice + fScreenAdjustmentFor2Wides + fScreenAdjustmentFor2Wides_WindowFraming_Screen

                End If

                fPrice = fNewBaseStandardSizingUnitPrice

                ' Results above 999998 count as found only when the nominal size is "Oversized",
                ' and they are not returned. A result of 0 means not found. Any other value counts
                ' as found but is returned only when oW is the first window in the list, so the
                ' other members get 0 with the flag True.
                If fPrice > 999998 Then
                    If sSpecialFrameType = "Oversized" Then bMultiWidePricingFound = True
                ElseIf fPrice = 0 Then
                    bMultiWidePricingFound = False
                Else
                    bMultiWidePricingFound = True
                    If oWL.Item(0) Is oW Then
                        Return fPrice
                    End If
                End If
            End If

        End If


    End Function
#End Region

End Class
