' Prices multi-wide casement and awning groups by building a dimension price-table name from the
' window's series, product type, group size and the quote's price book, then looking it up on the
' window set. A paint routine walks every window of a VSACommon and adds custom 70% Fluoropolymer
' exterior color codes to caller-owned touch-up and spray-can lists, with no duplicates. A third
' routine decides from jamb depth and mull options whether a Forgent Series window reports True.
' The routines share no state. Each reads question answers through GetQuestionCurrentBackEndValue,
' either on the window itself or on its ParentWrapping.
Imports ZALDETIA.PKLibrary.CommonLibrary.CommonConstants
Imports ZALDETIA.PKLibrary.CommonLibrary.CommonItemInfo
Imports System.Math
Imports ZALDETIA.PKLibrary.CommonLibrary.CommonAutDrivers

Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary
#Region " Change for Broken Series v2 (8/18/09) "
    ''' <summary>
    ''' Returns the group price only to the first window of the multi-wide list; every other call
    ''' returns 0. The ByRef flag tells the caller whether a price was found even when 0 is
    ''' returned, so callers must read both the return value and the flag.
    ''' </summary>
    Public Shared Function GetMultWideCasementPricing(ByVal oWS As Windowset, ByVal oW As Window, Optional ByRef bMultiWidePricingFound As Boolean = False) As Single
        ' Reset first so that every early fall-through to the final Return 0 leaves the flag
        ' False.
        bMultiWidePricingFound = False
        ' Variables
        Dim ProductType As String = GetQuestionCurrentBackEndValue(oW, "Unit", "Nominal Size", False, "")
        Dim Is2011Catalog As Boolean = CC_Is2011Catalog(oW)
        Dim IsSpecialGeo As Boolean = CC_IsSpecialGeo(oW)
        ' The count of this list is appended to casement table names and decides whether
        ' multi-wide pricing applies at all.
        Dim mw As WindowList = CreateMultiWideWindowList(oWS, oW)

        Dim dPrice As Single
        Dim dError As WeltaRia.Data.PricingReturnCodes
        Dim TotalWidth As Single

        Dim TotalHeight As Single
        Dim sPriceTable As String

        ' Initialize variables that need it
        dPrice = 0

        ' Only call for Multiwide products that are not special geos
        If mw.Count > 1 AndAlso Not IsSpecialGeo Then
            ' Casement fixed units are priced on the combined size of the whole list; awnings use
            ' only this window's own width and height.
            If oW.BaseProductType = ProductTypes.CasementFixed Then
                GetTotalWindowListWidthHeight(mw, TotalWidth, TotalHeight)
            Else
                TotalWidth = oW.Width
                TotalHeight = oW.Height
            End If
            ' Build the Pricing Lookup code
            sPriceTable = ""
            ' Because each price-book test is OR'ed with Quote Is Nothing, a missing quote always
            ' lands in this first branch. Books 7, 6, 4 and 3 are reached only with a quote
            ' present, and anything else falls to the catalog check.
            If oW.LibraryObject.Quote Is Nothing OrElse oW.LibraryObject.Quote.PriceBook = 8 Then
                ' 2017 Pricing
                If oW.SeriesName = "Classic Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    ' Casement names carry the group size, e.g. Classic Series with 3 windows
                    ' gives "ClassicCSBasePrices3", then "ClassicCSBasePrices3 2017" after the
                    ' suffix.
                    sPriceTable = "ClassicCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Ultra Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "UltraCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Heritage Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "HeritageCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Classic Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    ' Awning table names carry no window count. A series outside these three
                    ' leaves sPriceTable empty, so no lookup runs and dPrice stays 0.
                    sPriceTable = "ClassicAWBasePrices"
                ElseIf oW.SeriesName = "Ultra Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "UltraAWBasePrices"
                ElseIf oW.SeriesName = "Heritage Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "HeritageAWBasePrices"
                End If
                ' The " 2017" suffix is appended here and for books 7, 6 and 4. Only book 3 uses "
                ' 2014", and each book passes its own CatalogType.
                If Len(sPriceTable) > 0 Then
                    sPriceTable = sPriceTable & " 2017"
                    ' Perform the pricing lookup
                    dPrice = oWS.LookupPricingDim(sPriceTable, "0", TotalWidth, TotalHeight, dError, WeltaRia.Data.CatalogType.NewSeventeenCatalog)
                End If
                ' Neither year suffix contains a 6, so this matches only when the appended window
                ' count contains one. For example, 6 casements give "UltraCSBasePrices6 2017", and
                ' unless the nominal size mentions W-Series or L-Series the price is forced to
                ' 999999.
                If (sPriceTable.Contains("6") And Not (ProductType.Contains("W-Series") Or ProductType.Contains("L-Series"))) Then
                    dPrice = 999999
                End If
            ElseIf oW.LibraryObject.Quote Is Nothing OrElse oW.LibraryObject.Quote.PriceBook = 7 Then
                ' 2015 Pricing
                If oW.SeriesName = "Classic Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "ClassicCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Ultra Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "UltraCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Heritage Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "HeritageCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Classic Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "ClassicAWBasePrices"
                ElseIf oW.SeriesName = "Ultra Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "UltraAWBasePrices"
                ElseIf oW.SeriesName = "Heritage Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "HeritageAWBasePrices"
                End If
                If Len(sPriceTable) > 0 Then
                    sPriceTable = sPriceTable & " 2017"
                    ' Perform the pricing lookup
                    dPrice = oWS.LookupPricingDim(sPriceTable, "0", TotalWidth, TotalHeight, dError, WeltaRia.Data.CatalogType.NewSeventeenCatalog)
                End If
                If (sPriceTable.Contains("6") And Not (ProductType.Contains("W-Series") Or ProductType.Contains("L-Series"))) Then
                    dPrice = 999999
                End If
            ElseIf oW.LibraryObject.Quote Is Nothing OrElse oW.LibraryObject.Quote.PriceBook = 6 Then
                ' 2014 +5 Pricing
                If oW.SeriesName = "Classic Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "ClassicCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Ultra Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "UltraCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Heritage Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "HeritageCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Classic Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "ClassicAWBasePrices"
                ElseIf oW.SeriesName = "Ultra Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "UltraAWBasePrices"
                ElseIf oW.SeriesName = "Heritage Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "HeritageAWBasePrices"
                End If
                If Len(sPriceTable) > 0 Then
                    sPriceTable = sPriceTable & " 2017"
                    ' Perform the pricing lookup
                    dPrice = oWS.LookupPricingDim(sPriceTable, "0", TotalWidth, TotalHeight, dError, WeltaRia.Data.CatalogType.NewsixteenCatalog)
                End If
                If (sPriceTable.Contains("6") And Not (ProductType.Contains("W-Series") Or ProductType.Contains("L-Series"))) Then
                    dPrice = 999999
                End If
            ElseIf oW.LibraryObject.Quote Is Nothing OrElse oW.LibraryObject.Quote.PriceBook = 4 Then
                ' 2014 +4 Pricing
                If oW.SeriesName = "Classic Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "ClassicCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Ultra Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "UltraCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Heritage Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "HeritageCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Classic Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "ClassicAWBasePrices"
                ElseIf oW.SeriesName = "Ultra Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "UltraAWBasePrices"
                ElseIf oW.SeriesName = "Heritage Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "HeritageAWBasePrices"
                End If
                If Len(sPriceTable) > 0 Then
                    sPriceTable = sPriceTable & " 2017"
                    ' Perform the pricing lookup
                    dPrice = oWS.LookupPricingDim(sPriceTable, "0", TotalWidth, TotalHeight, dError, WeltaRia.Data.CatalogType.NewFourCatalog)
                End If
                If (sPriceTable.Contains("6") And Not (ProductType.Contains("W-Series") Or ProductType.Contains("L-Series"))) Then
                    dPrice = 999999
                End If
            ElseIf oW.LibraryObject.Quote Is Nothing OrElse oW.LibraryObject.Quote.PriceBook = 3 Then
                ' 2014 +3 Pricing
                If oW.SeriesName = "Classic Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "ClassicCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Ultra Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "UltraCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Heritage Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "HeritageCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Classic Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "ClassicAWBasePrices"
                ElseIf oW.SeriesName = "Ultra Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "UltraAWBasePrices"
                ElseIf oW.SeriesName = "Heritage Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "HeritageAWBasePrices"
                End If
                If Len(sPriceTable) > 0 Then
                    ' Book 3 pairs the " 2014" suffix with the NewThreeCatalog type.
                    sPriceTable = sPriceTable & " 2014"
                    ' Perform the pricing lookup
                    dPrice = oWS.LookupPricingDim(sPriceTable, "0", TotalWidth, TotalHeight, dError, WeltaRia.Data.CatalogType.NewThreeCatalog)

                End If
                If (sPriceTable.Contains("6") And Not (ProductType.Contains("W-Series") Or ProductType.Contains("L-Series"))) Then
                    dPrice = 999999
                End If
            ElseIf Not Is2011Catalog Then
                If oW.SeriesName = "Classic Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "ClassicCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Ultra Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "UltraCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Heritage Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "HeritageCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Classic Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "ClassicAWBasePrices"
                ElseIf oW.SeriesName = "Ultra Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "UltraAWBasePrices"
                ElseIf oW.SeriesName = "Heritage Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "HeritageAWBasePrices"
                End If

                ' Only build lookup code if price table can be found
                If Len(sPriceTable) > 0 Then
                    ' An empty table name skips the lookup here as well, leaving dPrice at 0.
                    dPrice = oWS.LookupPricingDim(sPriceTable, "0", TotalWidth, TotalHeight, dError, WeltaRia.Data.CatalogType.OldCatalog)
                End If

            Else
                ' Determine the table to use for performing the pricing lookup
                If oW.SeriesName = "Classic Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "ClassicCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Ultra Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "UltraCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Heritage Series" And (oW.BaseProductType = ProductTypes.CasementFixed) Then
                    sPriceTable = "HeritageCSBasePrices" & mw.Count
                ElseIf oW.SeriesName = "Classic Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "ClassicAWBasePrices"
                ElseIf oW.SeriesName = "Ultra Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "UltraAWBasePrices"
                ElseIf oW.SeriesName = "Heritage Series" And (oW.BaseProductType = ProductTypes.Awning) Then
                    sPriceTable = "HeritageAWBasePrices"
                End If

                ' Only build lookup code if price table can be found
                If Len(sPriceTable) > 0 Then
                    ' 2011-catalog names get the " 2011" suffix. The six-window override follows,
                    ' just as in the price-book branches.
                    sPriceTable = sPriceTable & " 2011"
                    ' Perform the pricing lookup
                    dPrice = oWS.LookupPricingDim(sPriceTable, "0", TotalWidth, TotalHeight, dError, WeltaRia.Data.CatalogType.NewCatalog)
                End If
                If (sPriceTable.Contains("6") And Not (ProductType.Contains("W-Series") Or ProductType.Contains("L-Series"))) Then
                    dPrice = 999999
                End If
            End If
            ' Determine what price should be returned
            If dPrice > 999998 Then
                If ProductType = "Oversized" Then
                    bMultiWidePricingFound = True
                End If

            ElseIf dPrice = 0 Then
                ' Pricing not found
                bMultiWidePricingFound = False
            Else
                ' Pricing found - return only for the first window in the list
                bMultiWidePricingFound = True
                ' The reference comparison ensures the group price is charged once per list rather
                ' than once per member.
                If mw(0) Is oW Then
                    Return dPrice
                End If
            End If
        End If

        ' Reached for single windows, special geos, zero or sentinel prices, and every list member
        ' after the first.
        Return 0
    End Function

    ''' <summary>
    ''' Has no declared return type and always returns 0. Its result is what it adds to the two
    ''' lists passed in, which the caller owns and may already hold codes. Only Ultra or VistaLuxe
    ''' windows are examined.
    ''' </summary>
    Private Shared Function DetermineAdditionalPaintNeeded(ByVal Common As VSACommon, ByVal lTouchUpColors As List(Of String), ByVal lSprayCanColors As List(Of String))
        ' Casing, sill and horns answers come from the window's ParentWrapping, while unit type
        ' comes from the window itself.
        For Each aw As AWindow In Common.Windows
            If CC_IsUltra(aw) Or CC_IsVistaLuxe(aw) Then
                Dim sCasing As String = GetQuestionCurrentBackEndValue(aw.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
                Dim sSill As String = GetQuestionCurrentBackEndValue(aw.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True, "")
                Dim sHorns As String = GetQuestionCurrentBackEndValue(aw.ParentWrapping, "Casing-Jambs-Trim", "Extended Horns", True, "")
                Dim sUnitType As String = GetQuestionCurrentBackEndValue(aw, "Unit", "Unit Type", True, "")
                ' Field-service windows take their unit type from the Replacement Item answer
                ' instead, so that answer drives which frame and sash checks run below.
                If CC_IsFieldService(aw) Then
                    sUnitType = GetQuestionCurrentBackEndValue(aw, "Unit", "Replacement Item", True, "")
                End If

                ' "Complete Unit" runs both this frame block and the sash block below; "Frame
                ' Only" runs this one alone.
                If (sUnitType = "Complete Unit" Or sUnitType = "Frame Only") Then
                    'get the exterior frame color info
                    Dim kSFinfo As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(aw, "Frame", "Exterior", True)
                    ' A color code is collected only when the color is custom, the finish is 70%
                    ' Fluoropolymer and the code is non-empty.
                    If kSFinfo.DW_Color.Contains("Custom") AndAlso kSFinfo.DW_Finish.Contains("70% Fluoropolymer") AndAlso kSFinfo.DW_ColorCode IsNot Nothing AndAlso kSFinfo.DW_ColorCode <> "" Then
                        If Not lTouchUpColors.Contains(kSFinfo.DW_ColorCode) Then
                            lTouchUpColors.Add(kSFinfo.DW_ColorCode)
                        End If
                        ' Frame colors go to the spray-can list only for folding doors and folding
                        ' windows. Casing and sill colors instead depend on a special finish type
                        ' returned by the library call.
                        If (CC_IsFoldingDoor(aw) Or CC_IsFoldingWindow(aw)) AndAlso (Not lSprayCanColors.Contains(kSFinfo.DW_ColorCode)) Then
                            lSprayCanColors.Add(kSFinfo.DW_ColorCode)
                        End If
                    End If

                    ' This should return information for the ext casing if it is applied
                    If Not sCasing = "" And Not sCasing = "No Casing" Then
                        ' Get the exterior casing color info
                        kSFinfo = GetSpeciesFinishColorDescription(aw, "Exterior Casing/Accessories", "Exterior", True)
                        ' Casing and sill both read color info from the "Exterior
                        ' Casing/Accessories" section, so a window with both adds the same code
                        ' twice; the Contains checks keep one copy.
                        If kSFinfo.DW_Color.Contains("Custom") AndAlso kSFinfo.DW_ColorCode <> "" AndAlso kSFinfo.DW_Finish.Contains("70% Fluoropolymer") Then
                            If Not lTouchUpColors.Contains(kSFinfo.DW_ColorCode) Then
                                lTouchUpColors.Add(kSFinfo.DW_ColorCode)
                            End If
                            Dim sSpecialFinishType As String = ""
                            ' The ten-slot array is handed by reference to the library function.
                            ' Slot 6 holds sSpecialFinishType, and the last slot carries the
                            ' window.
                            Dim oArgs() As Object = {sCasing, "", kSFinfo.DW_Color, "", "", "", sSpecialFinishType, "", 0.0F, aw}
                            Call aw.LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "WoodAddExteriorCasingParts_GetEndCapInfo", oArgs)
                            ' Element 6 is read back after the call. A non-empty value marks the
                            ' color as also needing a spray can.
                            sSpecialFinishType = CStr(oArgs(6))
                            If Not sSpecialFinishType = "" Then
                                If Not lSprayCanColors.Contains(kSFinfo.DW_ColorCode) Then
                                    lSprayCanColors.Add(kSFinfo.DW_ColorCode)
                                End If
                            End If
                        End If
                    End If

                    ' The sill block mirrors the casing block, except that it may pass "Horns" in
                    ' the second slot of the argument array.
                    If Not sSill = "" And Not sSill = "No Sill Nosing" Then
                        'get the exterior casing/accessories color info for the sill nosing
                        kSFinfo = GetSpeciesFinishColorDescription(aw, "Exterior Casing/Accessories", "Exterior", True)
                        If kSFinfo.DW_Color.Contains("Custom") AndAlso kSFinfo.DW_ColorCode <> "" AndAlso kSFinfo.DW_Finish.Contains("70% Fluoropolymer") Then
                            If Not lTouchUpColors.Contains(kSFinfo.DW_ColorCode) Then
                                lTouchUpColors.Add(kSFinfo.DW_ColorCode)
                            End If
                            Dim sHC As String = ""
                            ' "Horns" is sent only for extended horns answered as 6" on each side
                            ' or Custom; any other answer sends an empty string.
                            If sHorns = "6"" on Each Side" Or sHorns = "Custom" Then
                                sHC = "Horns"
                            End If
                            Dim sSpecialFinishType As String = ""
                            Dim oArgs() As Object = {sSill, sHC, kSFinfo.DW_Color, "", "", "", sSpecialFinishType, "", 0.0F, aw}
                            Call aw.LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "WoodAddExteriorCasingParts_GetEndCapInfo", oArgs)
                            sSpecialFinishType = CStr(oArgs(6))
                            If Not sSpecialFinishType = "" Then
                                If Not lSprayCanColors.Contains(kSFinfo.DW_ColorCode) Then
                                    lSprayCanColors.Add(kSFinfo.DW_ColorCode)
                                End If
                            End If
                        End If
                    End If
                End If

                ' "Sash Only" runs just this block. Sash colors are added to the touch-up list
                ' only, never to the spray-can list.
                If (sUnitType = "Complete Unit") Or (sUnitType = "Sash Only") Then
                    'get the exterior sash color info
                    Dim kSFinfo As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(aw, "Sash", "Exterior", True)
                    If kSFinfo.DW_Color.Contains("Custom") AndAlso kSFinfo.DW_Finish.Contains("70% Fluoropolymer") AndAlso kSFinfo.DW_ColorCode IsNot Nothing AndAlso kSFinfo.DW_ColorCode <> "" Then
                        If Not lTouchUpColors.Contains(kSFinfo.DW_ColorCode) Then
                            lTouchUpColors.Add(kSFinfo.DW_ColorCode)
                        End If
                    End If

                End If

            End If
        Next

        ' The value carries no information; callers should read the lists.
        Return 0
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object. It yields True or False only for
    ''' Forgent Series windows that are not cut short in the loop; every other path returns Nothing.
    ''' </summary>
    Private Shared Function DetermineifJambsApplied(ByVal oWindow As Window)
        If oWindow.SeriesName = "Forgent Series" Then
            Dim sJambApplied, sJD As String
            'Changes for Forgent RequirementWI#255233
            Dim sJambDepth As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
            Dim sOtherJambDepth As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Other Jamb Depth", True, "")
            ' When the answer is "Other", the free-entry jamb depth replaces it, and that text is
            ' what Frac2Num converts.
            If sJambDepth = "Other" Then
                sJambDepth = sOtherJambDepth
            End If
            ' jd is fixed before the loop, so the depth test gives the same answer for every mull.
            Dim jd As Single = Frac2Num(sJambDepth)
            sJambApplied = ""
            sJD = ""
            ' do this for only above 6 7/8
            Dim massMullGroup As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
            Dim sMullOption As String = ""
            If Not massMullGroup Is Nothing Then
                For Each oMull As Mull In massMullGroup.Mulls
                    ' sMullOption is not cleared between mulls, so a mull without a selected
                    ' option reuses the previous mull's backend name. On the first mull it stays
                    ' "".
                    If Not oMull.SelectedMullOption Is Nothing Then
                        sMullOption = oMull.SelectedMullOption.BackendName
                    End If
                    ' Every mull must be a reinforced 1/2" mull. For example, with jd 7.25 and two
                    ' reinforced mulls the result is True, while with jd 6.875 it is False.
                    Select Case sMullOption
                        Case "Reinforced 1/2"" Mull"
                            If jd >= 7 Then
                                sJambApplied = "No"
                            End If
                        ' Any other option, including an empty one on the first mull, leaves the
                        ' function at once and returns Nothing rather than False.
                        Case Else
                            Exit Function
                    End Select
                Next
            End If
            ' True only when the loop completed, every mull examined was reinforced, and the jamb
            ' depth was at least 7.
            If sJambApplied = "No" Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

#End Region

End Class
