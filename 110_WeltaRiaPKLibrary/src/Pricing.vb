Option Strict Off
Option Explicit On
Imports TormeVex
Imports System.Math

''' <summary>
''' Pricing script for the configurator. It zeroes free samples, records list-price details, prices
''' custom charges, and applies vinyl or wood discounts by price book.
''' </summary>
Public Class Pricing : Inherits GeneratedScript_Pricing


#Region "standard sub routines"

    Protected Overrides Sub RunPricing()
        MyBase.RunPricing()


        ' Discounts are added after the base pricing run, and GetTotalPrice reads the pricing
        ' modifiers as they stand at this point.
        ApplyClientDiscounts(m_Common)

    End Sub

    Protected Overrides Sub GeneratePriceMods()
        MyBase.GeneratePriceMods()

        ' The list price and ConfigPD details are recorded here, before free-sample zeroing below,
        ' so they keep list values even when the sample is offered at no charge.
        CreateConfigListPrice()

        '' For Marketing Apps Charge Only
        If m_lUnitPriceMods.Count > 0 AndAlso m_lUnitPriceMods.Item(0).ContainingUnit IsNot Nothing Then


            ' The first unit's containing window alone decides the free-sample state for every
            ' unit, mull, windowset and common list.
            Dim oFreeSampleWindow As AWindow = m_lUnitPriceMods.Item(0).ContainingUnit

            Dim bFreeSample As Boolean = CSSharedFunctions.GetQuestionCurrentBackEndValue(oFreeSampleWindow, "Internal Use", "Offer at No Charge", True) = "Yes"

            ' Only mods named exactly "Base Price" are zeroed; every other price mod on a free
            ' sample keeps its value.
            If bFreeSample Then
                Dim oPriceMod As NonCS_Pricing.ScriptPriceMod
                Dim iCounter As Integer
                For iCounter = 0 To m_lUnitPriceMods.Count - 1
                    For Each oPriceMod In m_lUnitPriceMods.Item(iCounter).lPriceMods
                        If oPriceMod.Name = "Base Price" Then
                            oPriceMod.Value = 0
                        End If
                    Next

                    'console pricing
                    For Each oSubUnitList In m_lUnitPriceMods.Item(iCounter).lSubUnits.Keys
                        Dim iConsoleSubCounter As Integer
                        For iConsoleSubCounter = 0 To m_lUnitPriceMods.Item(iCounter).lSubUnits(oSubUnitList).Count - 1
                            For Each oPriceMod In m_lUnitPriceMods.Item(iCounter).lSubUnits(oSubUnitList).Item(iConsoleSubCounter).lPriceMods
                                If oPriceMod.Name = "Base Price" Then
                                    oPriceMod.Value = 0
                                End If
                            Next
                        Next iConsoleSubCounter
                    Next
                Next iCounter

                For iCounter = 0 To m_lMullPriceMods.Count - 1
                    For Each oPriceMod In m_lMullPriceMods.Item(iCounter).lPriceMods
                        If oPriceMod.Name = "Base Price" Then
                            oPriceMod.Value = 0
                        End If
                    Next
                Next iCounter

                For iCounter = 0 To m_lWindowsetPriceMods.Count - 1
                    For Each oPriceMod In m_lWindowsetPriceMods.Item(iCounter).lPriceMods
                        If oPriceMod.Name = "Base Price" Then
                            oPriceMod.Value = 0
                        End If
                    Next
                Next iCounter

                For Each oPriceMod In m_CommonPriceMods.lPriceMods
                    If oPriceMod.Name = "Base Price" Then
                        oPriceMod.Value = 0
                    End If
                Next
            End If

        End If

    End Sub

#End Region


#Region "config list price"

    Private Sub CreateConfigListPrice()
        Dim fConfigListPrice As Single
        fConfigListPrice = 0
        Dim iCount As Integer
        ' loop through the various lists of pricing details
        For iCount = 0 To m_lUnitPriceMods.Count - 1
            fConfigListPrice = fConfigListPrice + CreateConfigPricingDetails(m_lUnitPriceMods.Item(iCount), m_lUnitPriceMods.Item(iCount).lPriceMods)
            ' go through the sub units if necessary
            For Each oSubUnitType As SubUnitTypes In m_lUnitPriceMods.Item(iCount).lSubUnits.Keys
                For iCountSub As Integer = 0 To m_lUnitPriceMods.Item(iCount).lSubUnits(oSubUnitType).Count - 1
                    fConfigListPrice += CreateConfigPricingDetails(m_lUnitPriceMods.Item(iCount).lSubUnits(oSubUnitType).Item(iCountSub), m_lUnitPriceMods.Item(iCount).lSubUnits(oSubUnitType).Item(iCountSub).lPriceMods)
                Next
            Next
        Next
        For iCount = 0 To m_lMullPriceMods.Count - 1
            fConfigListPrice = fConfigListPrice + CreateConfigPricingDetails(m_lMullPriceMods.Item(iCount), m_lMullPriceMods.Item(iCount).lPriceMods)
        Next
        For iCount = 0 To m_lWindowsetPriceMods.Count - 1
            fConfigListPrice = fConfigListPrice + CreateConfigPricingDetails(m_lWindowsetPriceMods.Item(iCount), m_lWindowsetPriceMods.Item(iCount).lPriceMods)
        Next
        ' Common mods have no container, so their detail names carry no prefix or suffix.
        fConfigListPrice = fConfigListPrice + CreateConfigPricingDetails(Nothing, m_CommonPriceMods.lPriceMods)
        ' save the list price
        m_Common.ExtraFields.Add(New NameValue.clsNameValue("ConfigLP", fConfigListPrice.ToString("F2")))
    End Sub
    ''' <summary>
    ''' Adds one ConfigPD entry per recorded price mod and returns the sum of the recorded values.
    ''' Mods that are Nothing, Temporary, outside eSalesPricing, at or above 999999, or zero without
    ''' VisibleWhenZero are not recorded and not counted.
    ''' </summary>
    Private Function CreateConfigPricingDetails(ByVal Container As NonCS_Pricing.PriceModContainer, ByVal PriceModList As NonCS_Pricing.ScriptPriceModList) As Single
        Dim fConfigListPrice As Single
        Dim oPriceMod As NonCS_Pricing.ScriptPriceMod
        fConfigListPrice = 0
        For Each oPriceMod In PriceModList
            If oPriceMod Is Nothing Then
                GoTo NextItem
            End If
            Dim fValue As Single
            fValue = oPriceMod.Value
            ' The value is clamped to MinValue..MaxValue before it is recorded or summed. For
            ' example, Value 150 with MaxValue 120 is recorded and counted as 120.
            If fValue < oPriceMod.MinValue Then
                fValue = oPriceMod.MinValue
            ElseIf fValue > oPriceMod.MaxValue Then
                fValue = oPriceMod.MaxValue
            End If
            If oPriceMod.Temporary Then
                GoTo NextItem
            End If
            If oPriceMod.Category <> NonCS_Pricing.ScriptPriceModCategory.eSalesPricing Then
                GoTo NextItem
            End If
            ' don't include informational pricing details unless they do so intentionally
            If fValue >= 999999 Then
                GoTo NextItem
            End If
            ' This zero test uses the raw Value, not the clamped one. A mod with Value 0, MinValue
            ' 10 and VisibleWhenZero True is recorded as 10.00.
            If oPriceMod.Value = 0 AndAlso oPriceMod.VisibleWhenZero = False Then
                GoTo NextItem
            End If
            If oPriceMod.Value >= 999999 Then
                GoTo NextItem
            End If
            Dim strConfigPriceDetail As String
            Dim strPrefix As String
            Dim strSuffix As String
            strConfigPriceDetail = ""
            strPrefix = ""
            If Container IsNot Nothing Then
                strPrefix = Container.ModNamePrefix
            End If
            strSuffix = ""
            If Container IsNot Nothing Then
                strSuffix = Container.ModNameSuffix
            End If
            ' Each entry is "prefix+name+suffix,value,name", e.g. "W1 Base Price,125.50,Base
            ' Price", then zipped and Base64 encoded.
            strConfigPriceDetail = strConfigPriceDetail & strPrefix & oPriceMod.Name & strSuffix
            ' F2 formats with the current culture's decimal separator.
            strConfigPriceDetail = strConfigPriceDetail & "," & fValue.ToString("F2")
            strConfigPriceDetail = strConfigPriceDetail & "," & oPriceMod.Name
            ' zip and encode the data
            strConfigPriceDetail = Convert.ToBase64String(Zip.ZipData(strConfigPriceDetail))
            ' save the price details
            m_Common.ExtraFields.Add(New NameValue.clsNameValue("ConfigPD", strConfigPriceDetail))
            ' total up the prices that were saved
            fConfigListPrice = fConfigListPrice + fValue
NextItem:
        Next
        Return fConfigListPrice
    End Function

#End Region


#Region "Custom Value"

    '********** Custom Price Function Start **********
    ' This function is where you carry out your custom pricing functions.
    ' The FunctionName parameter tells you which custom function is being run at the moment
    Protected Overrides Function CustomValue(ByVal FunctionName As String, ByVal Params As NonCS_Pricing.CustomPricingValueParam) As Single
        Dim fCustomValue As Single
        fCustomValue = MyBase.CustomValue(FunctionName, Params)

        ' handle custom pricing functions here
        'get our current window from the Params
        Dim oWin As Window = CType(CType(Params, NonCS_Pricing.CustomPricingFunctionParam).Window, Window)

        Dim oLastPrice As Single

        'Try to determine if Marketing is Free of Charge
        Dim bFreeSample As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Internal Use", "Offer at No Charge", True)
        Dim PriceCatalog As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Price Catalogs", "Item", True)

        ' The last lookup key is 7 when there is no quote or the quote uses price book 7, and 8
        ' for any other price book.
        oLastPrice = 7
        If LibraryObject.Quote IsNot Nothing AndAlso LibraryObject.Quote.PriceBook <> 7 Then oLastPrice = 8

        ' A free sample ("Yes" exactly) returns 0 for every custom function. A function that is
        ' not listed, or has no window, leaves the Select without an explicit Return.
        If Not bFreeSample = "Yes" Then
            Select Case FunctionName
                Case "ReturnBaseChargePrice"
                    If oWin IsNot Nothing Then

                        Dim strLookup As String = "Base Charge"
                        Return OrderProcessingPrice(oWin, Params, strLookup)

                    End If

                Case "ReturnMarketingMaterialsPrice"
                    If oWin IsNot Nothing Then
                        Return MarketingMaterialsPrice(oWin, Params)

                    End If
                Case "ReturnCatalogShippingPrice"
                    If oWin IsNot Nothing Then
                        ' Only this exact catalog answer is priced; any other catalog gets no
                        ' shipping value from this case.
                        If PriceCatalog = "2011 Wood Products Price Catalog" Then
                            Dim CatalogPrice As Single
                            Dim CatalogPricee As Single
                            Dim CatalogQuantity As Double

                            CatalogPricee = oWin.LookupPricingAttr("-", "2", "-", "-", oLastPrice)
                            CatalogPrice = oWin.ParentCommon.WindowSets(0).ParentWindowGroup.Quantity
                            ' CatalogPrice here holds the windowset group quantity, not a price.
                            ' The lookup price applies per started group of 5 and is spread over
                            ' the items. For example, quantity 12 with a lookup of 10 gives
                            ' Ceiling(2.4) = 3 groups, so 3 * 10 / 12 = 2.5 each.
                            CatalogQuantity = Ceiling(CatalogPrice / 5)
                            Dim CatalogPricing As Single = CatalogQuantity * CatalogPricee / CatalogPrice
                            Return CatalogPricing

                        End If
                    End If

                Case "ReturnJobSiteDeliveryPrice"
                    If oWin IsNot Nothing Then
                        Dim strLookup As String = "Job Site Delivery Charge"
                        Return OrderProcessingPrice(oWin, Params, strLookup)

                    End If

                Case "ReturnChargedAmountPrice"
                    If oWin IsNot Nothing Then
                        Dim strLookup As String = "Charged Amount"
                        Return OrderProcessingPrice(oWin, Params, strLookup)

                    End If

                Case "ReturnResidentialDeliveryPrice"
                    If oWin IsNot Nothing Then
                        Dim strLookup As String = "Residential Delivery Charge"
                        Return OrderProcessingPrice(oWin, Params, strLookup)

                    End If

                Case "ReturnMilesOutsideofNormalRegionPrice"
                    If oWin IsNot Nothing Then
                        Dim strLookup As String = "Miles Outside of Normal Region Charge"
                        Return OrderProcessingPrice(oWin, Params, strLookup)

                    End If

                Case "ReturnOrderChangeChargePrice"
                    If oWin IsNot Nothing Then
                        Dim strLookup As String = "Order Change Charge"
                        Return OrderProcessingPrice(oWin, Params, strLookup)

                    End If

                Case "ReturnRMAPendingCredit"
                    If oWin IsNot Nothing Then
                        Dim strLookup As String = "RMA Pending Credit"
                        Return OrderProcessingPrice(oWin, Params, strLookup)

                    End If

                Case "ReturnCancellationChargePrice"
                    If oWin IsNot Nothing Then
                        Dim strLookup As String = "Cancellation Charge"
                        Return OrderProcessingPrice(oWin, Params, strLookup)

                    End If

                Case "ReturnDrawingChargePrice"
                    If oWin IsNot Nothing Then
                        Dim strLookup As String = "Drawing Charge"
                        Return OrderProcessingPrice(oWin, Params, strLookup)

                    End If

                Case "ReturnSiteVisitPrice"
                    If oWin IsNot Nothing Then
                        Dim strLookup As String = "Site Visit Charge"
                        Return FieldServicePrice(oWin, Params, strLookup)

                    End If

                Case "ReturnMilenixOrderChangeCosts"

                    If oWin IsNot Nothing Then
                        Return MilenixOrderChangeCosts(oWin)
                    End If

                ' This returns the same "Charged Amount" value as ReturnChargedAmountPrice.
                ' OrderProcessingPrice fills it when either the special delivery form or
                ' additional charges apply.
                Case "ReturnSpecialDeliveryRequestChargePrice"
                    If oWin IsNot Nothing Then
                        Dim strLookup As String = "Charged Amount"

                        Return OrderProcessingPrice(oWin, Params, strLookup)


                    End If

                Case "ReturnTotalTollCharge"
                    If oWin IsNot Nothing Then

                        Return TotalTollCharge(oWin.ParentCommon, oWin)

                    End If

                Case "ReturnTotalFerryCharge"
                    If oWin IsNot Nothing Then

                        Return TotalFerryCharge(oWin.ParentCommon, oWin)

                    End If

                    '''' CM-01046 - allows you to price out of route deliveries into the appropriate categories
                Case "ReturnOutOfRouteDeliveryCharge"
                    If oWin IsNot Nothing Then

                        Return OutOfRouteDeliveryCharge(oWin.ParentCommon, oWin)

                    End If


                Case "ReturnAdditionalCharges"
                    If oWin IsNot Nothing Then
                        Dim strLookup As String = "Additional Charges"

                        Return OrderProcessingPrice(oWin, Params, strLookup)

                    End If


                Case Else
                    'do nothing'

            End Select

        Else

            Return 0

        End If

    End Function
    '********** Custom Price Function End **********


    Protected Overrides Function CustomCondition(ByVal FunctionName As String, ByVal Params As NonCS_Pricing.CustomPricingConditionParam) As Boolean
        ' When the params carry no window, the first window of the common is used instead.
        Dim oWin As Window = CType(CType(Params, NonCS_Pricing.CustomPricingFunctionParam).Window, Window)
        If oWin Is Nothing Then
            oWin = CType(m_Common.Windows(0), Window)
        End If
        ' The condition is evaluated by CSSharedFunctions.CustomCondition through the library
        ' call, not in this class.
        Return CType(LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomCondition",
            New Object() {FunctionName, oWin}), Boolean)
    End Function
#End Region

#Region "Price Sub Routines"

    ''' <summary>
    ''' The multiplier from lookup table 21 scales only the glass and purchased parts costs. The
    ''' other Milenix costs are added as entered.
    ''' </summary>
    Private Function MilenixOrderChangeCosts(ByVal oWindow As WeltaRia.Window) As Single

        Dim MilenixOrderChangeCostsTotal As Single = 0
        Dim sInternalBackendCategory As String = "Internal Use"

        Dim lastDigit As Single = 7
        If LibraryObject.Quote IsNot Nothing AndAlso LibraryObject.Quote.PriceBook <> 7 Then lastDigit = 8

        Dim Multiplier As Single = oWindow.LookupPricingAttr("Yes", "21", "-", "-", lastDigit)

        MilenixOrderChangeCostsTotal += CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sInternalBackendCategory, "Milenix Glass Cost", False) * Multiplier
        MilenixOrderChangeCostsTotal += CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sInternalBackendCategory, "Milenix Drawings Cost", False)
        MilenixOrderChangeCostsTotal += CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sInternalBackendCategory, "Milenix Wood Parts Cost", False)
        MilenixOrderChangeCostsTotal += CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sInternalBackendCategory, "Milenix Metal Cost", False)
        MilenixOrderChangeCostsTotal += CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sInternalBackendCategory, "Milenix Prefinish Cost", False)
        MilenixOrderChangeCostsTotal += CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sInternalBackendCategory, "Milenix Purchased Parts Cost", False) * Multiplier
        MilenixOrderChangeCostsTotal += CSSharedFunctions.ReturnWindowAddonPrice(oWindow, sInternalBackendCategory, "Milenix Other Cost", False)


        Return MilenixOrderChangeCostsTotal

    End Function
    ''' <summary>
    ''' The windowset name chooses the lookup table. Price Catalogs are keyed by the "Item" answer
    ''' and every other type by the part number. An unlisted type prices at 0.
    ''' </summary>
    Protected Function MarketingMaterialsPrice(ByVal SourceWindow As Window, ByVal Params As NonCS_Pricing.CustomPricingValueParam) As Single

        Dim oWin As Window = CType(CType(Params, NonCS_Pricing.CustomPricingFunctionParam).Window, Window)

        Dim CatalogPricing As Single = 0

        Dim lastDigit As Single = 7
        If LibraryObject.Quote IsNot Nothing AndAlso LibraryObject.Quote.PriceBook <> 7 Then lastDigit = 8

        Dim ItemType As String = SourceWindow.ParentWindowset.Name
        Dim CatalogType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, SourceWindow.ParentWindowset.Name, "Item", True)
        Dim CatalogItem As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, SourceWindow.ParentWindowset.Name, "Part Number", True)
        Dim ItemQuantity As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, SourceWindow.ParentWindowset.Name, "Item Quantity", True)
        Dim ItemMultiplier As Single

        ItemMultiplier = CSSharedFunctions.Frac2Num(ItemQuantity)

        Select Case ItemType

            Case "Price Catalogs"
                CatalogPricing = oWin.LookupPricingAttr(CatalogType, "1", "-", "-", lastDigit)

            Case "Catalogs / Brochures"
                CatalogPricing = oWin.LookupPricingAttr(CatalogItem, "3", "-", "-", lastDigit)

            Case "Mailers / Postcards"
                CatalogPricing = oWin.LookupPricingAttr(CatalogItem, "4", "-", "-", lastDigit)

            Case "Sell Sheets"
                CatalogPricing = oWin.LookupPricingAttr(CatalogItem, "5", "-", "-", lastDigit)

            Case "Other Marketing Items"
                CatalogPricing = oWin.LookupPricingAttr(CatalogItem, "6", "-", "-", lastDigit)
            Case "Binders / Folders"
                CatalogPricing = oWin.LookupPricingAttr(CatalogItem, "12", "-", "-", lastDigit)

            Case "Color & Stain Samples"
                CatalogPricing = oWin.LookupPricingAttr(CatalogItem, "7", "-", "-", lastDigit)

            Case "Other Displays / Display Parts"
                CatalogPricing = oWin.LookupPricingAttr(CatalogItem, "20", "-", "-", lastDigit)
            Case "Hand Samples"
                CatalogPricing = oWin.LookupPricingAttr(CatalogItem, "8", "-", "-", lastDigit)

            Case "T-Wall Display Boards"
                CatalogPricing = oWin.LookupPricingAttr(CatalogItem, "11", "-", "-", lastDigit)

            Case "Tower Post"
                CatalogPricing = oWin.LookupPricingAttr(CatalogItem, "1023", "-", "-", lastDigit)

            ' Vinyl corner sections add the glass answer as a third lookup key.
            Case "Vinyl Corner Sections"
                Dim Glassquestion As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, SourceWindow.ParentWindowset.Name, "Glass", True)
                CatalogPricing = oWin.LookupPricingAttr(CatalogItem, "15", Glassquestion, "-", lastDigit)

            Case "Display Bags / Covers"
                CatalogPricing = oWin.LookupPricingAttr(CatalogItem, "13", "-", "-", lastDigit)
            Case "Promotional Items"
                CatalogPricing = oWin.LookupPricingAttr(CatalogItem, "14", "-", "-", lastDigit)

        End Select

        If ItemQuantity IsNot Nothing Then

            ' The item quantity multiplies the price unless the "Item" answer contains "10/pk"
            ' (case-sensitive) or the quantity parses to 0. For example, a lookup of 4.00 with
            ' Item Quantity "25" gives 100.
            If Not CatalogType.Contains("10/pk") = True _
            And Not ItemMultiplier = 0 Then

                CatalogPricing = CatalogPricing * ItemMultiplier

            End If

        End If

        Dim Quantity As Single = 1
        Dim QuestionGroupName As String = oWin.ParentWindowset.Name.ToString
        If oWin.QuestionGroups.Item(QuestionGroupName) IsNot Nothing AndAlso oWin.QuestionGroups.Item(QuestionGroupName).Questions.Item("Quantity") IsNot Nothing Then
            Quantity = oWin.QuestionGroups.Item(QuestionGroupName).Questions.Item("Quantity").CurrentFloatValue
        End If
        ' The Quantity answer multiplies again on top of the item quantity. Continuing the
        ' example, Quantity 3 turns 100 into 300. Values of 1 or less leave the price unchanged.
        If Quantity > 1 Then
            CatalogPricing *= Quantity

        End If

        Return CatalogPricing


    End Function

    ''' <summary>
    ''' Every charge is worked out on each call, and only the one named by strReturn is returned. An
    ''' unrecognised name returns 0.
    ''' </summary>
    Protected Function OrderProcessingPrice(ByVal SourceWindow As Window, ByVal Params As NonCS_Pricing.CustomPricingValueParam, ByVal strReturn As String) As Single

        ' ATTENTION: this sub is needed in order to price all the addon and change win products as well for the main products. 

        Dim TotalPrice As Single = 0

        'get our current window from the Params
        Dim oWin As Window = CType(CType(Params, NonCS_Pricing.CustomPricingFunctionParam).Window, Window)


        Dim dAdditionalPrice As Single = 0
        Dim dJobSiteDeliveryPrice As Single = 0
        Dim dMilesOutsideofNormalRegionPrice As Single = 0
        Dim dOrderChangeChargePrice As Single = 0
        Dim dCancellationChargePrice As Single = 0
        Dim dBaseChargePrice As Single = 0
        Dim dDrawingChargePrice As Single = 0
        Dim dChargedAmountPrice As Single = 0
        Dim dResidentialDeliveryPrice As Single = 0
        Dim dRMAPendingCredit As Single = 0

        Dim oRoot As Window
        oRoot = oWin
        While oRoot.ParentWindow IsNot Nothing
            oRoot = CType(oRoot.ParentWindow, Window)
        End While

        Dim lastDigit As Single = 7
        If LibraryObject.Quote IsNot Nothing AndAlso LibraryObject.Quote.PriceBook <> 7 Then lastDigit = 8

        Dim Bill2Address As String = "Yes"

        Dim JobSiteDeliveryCharge As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Job Site Delivery Charge", True)
        Dim ResidentialDeliveryCharge As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Residential Delivery Charge", True)
        Dim OutofNormalRegionCharge As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Outside of Normal Region Charge", True)
        Dim ChargedAmountCharge As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Charged Amount", True)
        Dim BasewindowChargeType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Base Charge", "Base Charge Type", True)
        Dim BasewindowChargeSites As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Charges For", True)

        Dim Manawa As Boolean = CSSharedFunctions.CC_IsOrderChangeCharge(SourceWindow)
        Dim Mullcancelcharges As Boolean = CSSharedFunctions.CC_IsCancellationCharge(SourceWindow)
        Dim Drawingcharges As Boolean = CSSharedFunctions.CC_IsDrawingCharge(SourceWindow)
        Dim Additionalcharges As Boolean = CSSharedFunctions.CC_IsAdditionalCharge(SourceWindow)
        Dim Specialdeliveryform As Boolean = CSSharedFunctions.CC_IsSpecialDeliveryForm(SourceWindow)
        Dim Basecharges As Boolean = CSSharedFunctions.CC_IsBaseCharge(SourceWindow)
        Dim specialJobSitePricing As Boolean = CSSharedFunctions.CC_SpecialJobsitePricing(SourceWindow)
        Dim Rma As Boolean = CSSharedFunctions.CC_IsRMA(SourceWindow)
        Dim InstallAssist As Boolean = CSSharedFunctions.CC_IsInstallAssist(SourceWindow)
        Dim OnSitePerformanceTesting As Boolean = CSSharedFunctions.CC_IsOnSitePerformanceTesting(SourceWindow)
        Dim strSpecial As String = "-"

        ' "Special" replaces "-" as the third lookup key for the delivery tables when special job
        ' site pricing applies.
        If specialJobSitePricing Then
            strSpecial = "Special"
        End If

        ' Comparing a String with Nothing using = is also true for an empty string, so unanswered
        ' and blank questions both count as no charge here.
        If JobSiteDeliveryCharge = Nothing And _
            ResidentialDeliveryCharge = Nothing And _
            OutofNormalRegionCharge = Nothing And _
            Manawa = False And _
            Mullcancelcharges = False And _
            Drawingcharges = False And _
            Specialdeliveryform = False And _
            Additionalcharges = False And _
            Basecharges = False And _
            Rma = False And _
            InstallAssist = False And _
            OnSitePerformanceTesting = False Then
            Return 0
        End If


        ' Any job site answer containing "Truck" is priced from table 16. "Other" takes the amount
        ' entered on the window instead.
        If JobSiteDeliveryCharge.Contains("Truck") Then

            dJobSiteDeliveryPrice = oWin.LookupPricingAttr(JobSiteDeliveryCharge, "16", strSpecial, "-", lastDigit)

        ElseIf JobSiteDeliveryCharge = "Other" Then
            dJobSiteDeliveryPrice = CSSharedFunctions.ReturnWindowAddonPrice(SourceWindow, "Internal Use", "Other Job Site Delivery Charge", False)

        End If
        If ResidentialDeliveryCharge = "Standard Charge" Then

            dResidentialDeliveryPrice = oWin.LookupPricingAttr(ResidentialDeliveryCharge, "17", strSpecial, "-", lastDigit)

        ElseIf ResidentialDeliveryCharge = "Other" Then
            dResidentialDeliveryPrice = CSSharedFunctions.ReturnWindowAddonPrice(SourceWindow, "Internal Use", "Other Residential Delivery Charge", False)

        End If
        ' Special job site pricing suppresses the mileage charge. The charge is miles times the
        ' table 18 rate, e.g. 40 miles at 2.50 gives 100.
        If OutofNormalRegionCharge = "Yes" And specialJobSitePricing = False Then

            Dim Miles As Single = 0

            Miles = CSSharedFunctions.ReturnWholeNumber(SourceWindow, "Internal Use", "Miles Outside of Normal Region", False)

            dMilesOutsideofNormalRegionPrice = Miles * oWin.LookupPricingAttr(Bill2Address, "18", "-", "-", lastDigit)

        End If

        If Manawa Then

            dOrderChangeChargePrice = CSSharedFunctions.ReturnWindowAddonPrice(SourceWindow, "Order Change Charge", "Order Change Charge", False)

        End If

        If Rma Then

            dRMAPendingCredit = CSSharedFunctions.ReturnWindowAddonPrice(SourceWindow, "RMA", "RMA Pending Credit", False)

        End If
        If Mullcancelcharges Then

            dCancellationChargePrice = CSSharedFunctions.ReturnWindowAddonPrice(SourceWindow, "Cancellation Charge", "Cancellation Charge", False)

        End If

        If Basecharges Then
            dBaseChargePrice = oWin.LookupPricingAttr(BasewindowChargeSites, "23", BasewindowChargeType, "-", lastDigit)
            Dim stain As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Base Charge", "Color", True)
            ' A Manawa coating colour with a custom stain replaces the standard base charge with
            ' the "Custom" row of table 23.
            If BasewindowChargeSites = "Manawa" And BasewindowChargeType = "Coating Color" And stain = "Custom" Then
                dBaseChargePrice = oWin.LookupPricingAttr(BasewindowChargeSites, "23", BasewindowChargeType, "Custom", lastDigit)
            End If
        End If

        If Drawingcharges Then
            dDrawingChargePrice = CSSharedFunctions.ReturnWindowAddonPrice(SourceWindow, "Drawing Charge", "Drawing Charge", False)

        End If

        ' The special delivery form and additional charges share the one "Charged Amount" answer.
        If Specialdeliveryform Or Additionalcharges Then

            dChargedAmountPrice = CSSharedFunctions.ReturnWindowAddonPrice(SourceWindow, "Internal Use", "Charged Amount", False)

        End If

        ' Install assist and on-site performance testing share the one "Additional Charges"
        ' answer.
        If InstallAssist Or OnSitePerformanceTesting Then

            dAdditionalPrice = CSSharedFunctions.ReturnWindowAddonPrice(SourceWindow, "Internal Use", "Additional Charges", False)


        End If

        Select Case strReturn

            Case "Job Site Delivery Charge"
                Return dJobSiteDeliveryPrice
            Case "Residential Delivery Charge"
                Return dResidentialDeliveryPrice
            Case "Miles Outside of Normal Region Charge"
                Return dMilesOutsideofNormalRegionPrice
            Case "Order Change Charge"
                Return dOrderChangeChargePrice
            Case "Cancellation Charge"
                Return dCancellationChargePrice
            Case "Base Charge"
                Return dBaseChargePrice
            Case "Drawing Charge"
                Return dDrawingChargePrice
            Case "Charged Amount"
                Return dChargedAmountPrice
            Case "RMA Pending Credit"
                Return dRMAPendingCredit
            Case "Additional Charges"
                Return dAdditionalPrice

            Case Else
                Return 0

        End Select


    End Function

    Private Function TotalTollCharge(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Return CSSharedFunctions.ReturnWindowAddonPrice(oWindow, "Job Site Information", "Total Toll Charge", True)

    End Function

    Private Function TotalFerryCharge(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Return CSSharedFunctions.ReturnWindowAddonPrice(oWindow, "Job Site Information", "Total Ferry Charge", True)

    End Function

    Private Function OutOfRouteDeliveryCharge(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single


        Return CSSharedFunctions.ReturnWindowAddonPrice(oWindow, "Internal Use", "Out of Route Delivery Charge", True)

    End Function

    ''' <summary>
    ''' Returns the table 19 site visit price only when "Offer At No Charge" is "No". A missing
    ''' answer returns 0, as does any other answer, including "Yes".
    ''' </summary>
    Protected Function FieldServicePrice(ByVal SourceWindow As Window, ByVal Params As NonCS_Pricing.CustomPricingValueParam, ByVal strReturn As String) As Single

        Dim oWin As Window = CType(CType(Params, NonCS_Pricing.CustomPricingFunctionParam).Window, Window)
        Dim SiteVisitPrice As Single = 0

        Dim strMultiQuestion As String = ""

        Dim oRoot As Window
        oRoot = oWin
        While oRoot.ParentWindow IsNot Nothing
            oRoot = CType(oRoot.ParentWindow, Window)

        End While

        Dim LastDigit As Single = 7

        If LibraryObject.Quote IsNot Nothing AndAlso LibraryObject.Quote.PriceBook <> 7 Then LastDigit = 8

        Dim Bill2Address As String = "Yes"
        Dim questioncollection As String

        questioncollection = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Offer At No Charge", False)
        If SourceWindow.ParentWindowset.TreeID.ToString = "109" Then
            strMultiQuestion = "Field Service"
        End If

        If questioncollection Is Nothing Then
            Return 0
        End If

        If questioncollection = "No" Then
            SiteVisitPrice = oWin.LookupPricingAttr(Bill2Address, "19", "-", "-", LastDigit)
        End If

        Select Case strReturn

            Case "Site Visit Charge"

                Return SiteVisitPrice
            Case Else
                Return 0

        End Select


    End Function

#End Region

#Region "Custom Discounts"
    'Custom Discounts are applied here

    Private Sub ApplyClientDiscounts(ByVal oC As VSACommon)
        ' The total is taken before the window check, so it includes every modifier whether or not
        ' a discount follows.
        Dim fTotalPrice As Single = GetTotalPrice(oC)
        If oC.Windows.Count = 0 Then Exit Sub


        Dim Vinylmaterial As Boolean = False
        If Me.clientInfo IsNot Nothing AndAlso Me.clientInfo.Groupings IsNot Nothing Then

            ' Any client grouping with IntegrationID "Vinyl" marks the quote as vinyl. Being
            ' supplied by Manawa also marks it as vinyl.
            For Each grp As ClientGrouping In Me.clientInfo.Groupings

                If grp.IntegrationID = "Vinyl" Then
                    Vinylmaterial = True
                End If

            Next grp

        End If

        If CSSharedFunctions.CC_IsSuppliedByManawa(oC.Windows(0)) Then

            Vinylmaterial = True

        End If
        ' Discounts apply only when the first window is a marketing sales tool or a discountable
        ' order-processing item.
        If CSSharedFunctions.CC_IsMarketingSalesTools(CType(oC.Windows(0), Window)) = True _
            Or CSSharedFunctions.CC_IsOrderProcessingDiscountable(CType(oC.Windows.Item(0), Window)) Then

            ' At most one discount is added: the first available one matching the material and
            ' price book, after which the sub exits. Price book 8 uses the 2021 codes and 7 the
            ' 2020 codes; other price books get none.
            For Each oDiscount As NameValue.clsNamefValue In oC.AvailableDiscounts

                If LibraryObject.Quote IsNot Nothing Then
                    If oDiscount.Name = "VINYL2021" And
                       Vinylmaterial = True And
                       LibraryObject.Quote.PriceBook = 8 Then

                        ' The amount is the total times the discount value. For example, 1000 *
                        ' 0.1 gives 100.
                        oC.AddDiscount(oDiscount.Name, (fTotalPrice * oDiscount.Value), True)
                        Exit Sub

                    ElseIf oDiscount.Name = "WOOD2021" And
                        Vinylmaterial = False And
                        LibraryObject.Quote.PriceBook = 8 Then

                        oC.AddDiscount(oDiscount.Name, (fTotalPrice * oDiscount.Value), True)
                        Exit Sub

                    ElseIf oDiscount.Name = "VINYL2020" And
                       Vinylmaterial = True And
                       LibraryObject.Quote.PriceBook = 7 Then

                        oC.AddDiscount(oDiscount.Name, (fTotalPrice * oDiscount.Value), True)
                        Exit Sub

                    ElseIf oDiscount.Name = "WOOD2020" And
                        Vinylmaterial = False And
                        LibraryObject.Quote.PriceBook = 7 Then

                        oC.AddDiscount(oDiscount.Name, (fTotalPrice * oDiscount.Value), True)
                        Exit Sub

                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sums the common's pricing modifiers, leaving out any value of 999998 or more.
    ''' </summary>
    Private Function GetTotalPrice(ByVal oC As VSACommon) As Single
        Dim fTotalPrice As Single
        For iPriceMod = 0 To oC.PricingModifiers.Count - 1
            If oC.PricingModifiers.Item(iPriceMod).Value < 999998 Then
                fTotalPrice += oC.PricingModifiers.Item(iPriceMod).Value
            End If
        Next
        Return fTotalPrice
    End Function

#End Region
End Class
