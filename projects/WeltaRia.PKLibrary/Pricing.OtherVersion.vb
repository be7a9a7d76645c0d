' Another version of members of Pricing that its built pieces also hold: those are built, these are not (see README).
Partial Public Class Pricing

    ''' <summary>
    ''' The base pricing runs first, and only then is a client discount worked out. That way the
    ''' total it is taken from is whatever the base pass leaves in m_Common's pricing modifiers.
    ''' </summary>
    Protected Overrides Sub RunPricing()
        MyBase.RunPricing()


        ApplyClientDiscounts(m_Common)

    End Sub

    ''' <summary>
    ''' The list price and its detail fields are recorded straight after the base call and before
    ''' any free-sample zeroing below. ConfigLP and the ConfigPD entries therefore keep the full
    ''' prices even when the order is offered at no charge.
    ''' </summary>
    Protected Overrides Sub GeneratePriceMods()
        MyBase.GeneratePriceMods()

        CreateConfigListPrice()

        '' For Marketing Apps Charge Only
        If m_lUnitPriceMods.Count > 0 AndAlso m_lUnitPriceMods.Item(0).ContainingUnit IsNot Nothing Then


            ' The no-charge answer is read only from the first unit's containing window, yet it
            ' zeroes base prices across every list. With no unit mods, or no containing unit on
            ' the first, nothing is zeroed.
            Dim oFreeSampleWindow As AWindow = m_lUnitPriceMods.Item(0).ContainingUnit

            ' Only the exact back-end value "Yes" counts; a blank or any other answer leaves every
            ' price as it is.
            Dim bFreeSample As Boolean = CSSharedFunctions.GetQuestionCurrentBackEndValue(oFreeSampleWindow, "Internal Use", "Offer at No Charge", True) = "Yes"

            If bFreeSample Then
                Dim oPriceMod As NonCS_Pricing.ScriptPriceMod
                Dim iCounter As Integer
                For iCounter = 0 To m_lUnitPriceMods.Count - 1
                    ' Only mods named exactly "Base Price" are set to zero; every other mod in the
                    ' list keeps its value.
                    For Each oPriceMod In m_lUnitPriceMods.Item(iCounter).lPriceMods
                        If oPriceMod.Name = "Base Price" Then
                            oPriceMod.Value = 0
                        End If
                    Next

                    'console pricing
                    For Each oSubUnitList In m_lUnitPriceMods.Item(iCounter).lSubUnits.Keys
                        Dim iConsoleSubCounter As Integer
                        ' lSubUnits groups sub-units by key, and each list under each key is
                        ' walked, so sub-unit base prices are zeroed along with their unit's.
                        For iConsoleSubCounter = 0 To m_lUnitPriceMods.Item(iCounter).lSubUnits(oSubUnitList).Count - 1
                            For Each oPriceMod In m_lUnitPriceMods.Item(iCounter).lSubUnits(oSubUnitList).Item(iConsoleSubCounter).lPriceMods
                                If oPriceMod.Name = "Base Price" Then
                                    oPriceMod.Value = 0
                                End If
                            Next
                        Next iConsoleSubCounter
                    Next
                Next iCounter

                ' Mull, windowset and common mods get the same treatment, so a free sample leaves
                ' no base price anywhere in the configuration.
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

                ' Common mods belong to no unit, so their one list is handled once rather than per
                ' index.
                For Each oPriceMod In m_CommonPriceMods.lPriceMods
                    If oPriceMod.Name = "Base Price" Then
                        oPriceMod.Value = 0
                    End If
                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' Sums the counted sales figures of every price-mod list in a fixed order: units with their
    ''' sub-units, then mulls, then windowsets, then common. The total is stored as the ConfigLP
    ''' extra field with two decimals. CreateConfigPricingDetails adds one ConfigPD field per
    ''' counted mod along the way, so all ConfigPD fields precede ConfigLP.
    ''' </summary>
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
        ' Common mods pass no container, so their detail names carry no prefix or suffix.
        fConfigListPrice = fConfigListPrice + CreateConfigPricingDetails(Nothing, m_CommonPriceMods.lPriceMods)
        ' save the list price
        m_Common.ExtraFields.Add(New NameValue.clsNameValue("ConfigLP", fConfigListPrice.ToString("F2")))
    End Sub

    ''' <summary>
    ''' Returns the sum of the counted mods' clamped values. For each counted mod it also writes one
    ''' ConfigPD field, zipped and Base64-encoded. The container's prefix and suffix let mods of the
    ''' same name on different units stay apart.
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
            ' The value is clamped to MinValue and MaxValue before it is counted: a Value of 120
            ' with MinValue 0 and MaxValue 100 adds 100 to the total and writes 100.00 in the
            ' detail.
            If fValue < oPriceMod.MinValue Then
                fValue = oPriceMod.MinValue
            ElseIf fValue > oPriceMod.MaxValue Then
                fValue = oPriceMod.MaxValue
            End If
            ' Temporary mods, and mods outside the eSalesPricing category, are left out of both
            ' the detail fields and the total.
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
            ' This test and the next read the raw Value, not the clamped one. A raw zero is
            ' skipped unless VisibleWhenZero is set, even if MinValue would lift it. A raw value
            ' of 999999 or more is skipped even when MaxValue clamps it lower.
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
            ' The detail is prefix, Name and suffix joined, then the clamped value with two
            ' decimals, then the bare Name, separated by commas. For example, prefix "W1 ", Name
            ' "Base Price", no suffix and value 250 give W1 Base Price,250.00,Base Price before
            ' zipping.
            strConfigPriceDetail = strConfigPriceDetail & strPrefix & oPriceMod.Name & strSuffix
            strConfigPriceDetail = strConfigPriceDetail & "," & fValue.ToString("F2")
            strConfigPriceDetail = strConfigPriceDetail & "," & oPriceMod.Name
            ' zip and encode the data
            strConfigPriceDetail = Convert.ToBase64String(Zip.ZipData(strConfigPriceDetail))
            ' save the price details
            m_Common.ExtraFields.Add(New NameValue.clsNameValue("ConfigPD", strConfigPriceDetail))
            ' total up the prices that were saved
            fConfigListPrice = fConfigListPrice + fValue
' Every skip jumps here, so the loop moves to the next mod without writing a detail or adding to
' the total.
NextItem:
        Next
        Return fConfigListPrice
    End Function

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

        ' The fifth argument of the catalog lookup is 7 when there is no quote or its price book
        ' is 7. Any other price book gives 8.
        oLastPrice = 7
        If LibraryObject.Quote IsNot Nothing AndAlso LibraryObject.Quote.PriceBook <> 7 Then oLastPrice = 8

        ' When the window's "Offer at No Charge" answer is "Yes", every custom function returns 0
        ' whatever its name. Otherwise the function name picks the charge, and each case needs a
        ' window before it computes anything.
        If Not bFreeSample = "Yes" Then
            Select Case FunctionName
                ' Order-processing cases differ only in the lookup name passed to
                ' OrderProcessingPrice. That name, not the function name, selects the charge.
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
                        ' Only for that exact catalog answer, the lookup price is charged once per
                        ' started batch of five and then spread over the first windowset's group
                        ' quantity, held in CatalogPrice. With quantity 12 and a lookup of 10,
                        ' Ceiling(12/5) = 3 batches give 3 * 10 / 12 = 2.5 per item.
                        If PriceCatalog = "2011 Wood Products Price Catalog" Then
                            Dim CatalogPrice As Single
                            Dim CatalogPricee As Single
                            Dim CatalogQuantity As Double

                            CatalogPricee = oWin.LookupPricingAttr("-", "2", "-", "-", oLastPrice)
                            CatalogPrice = oWin.ParentCommon.WindowSets(0).ParentWindowGroup.Quantity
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

                ' Site visits go through FieldServicePrice rather than OrderProcessingPrice.
                Case "ReturnSiteVisitPrice"
                    If oWin IsNot Nothing Then
                        Dim strLookup As String = "Site Visit Charge"
                        Return FieldServicePrice(oWin, Params, strLookup)

                    End If

                Case "ReturnMilenixOrderChangeCosts"

                    If oWin IsNot Nothing Then
                        Return MilenixOrderChangeCosts(oWin)
                    End If

                ' This case uses the same "Charged Amount" lookup as ReturnChargedAmountPrice, so
                ' both functions return the same figure for a window.
                Case "ReturnSpecialDeliveryRequestChargePrice"
                    If oWin IsNot Nothing Then
                        Dim strLookup As String = "Charged Amount"

                        Return OrderProcessingPrice(oWin, Params, strLookup)


                    End If

                Case "ReturnTotalTollCharge"
                    If oWin IsNot Nothing Then

                        ' Toll, ferry and out-of-route charges are each computed from the window's
                        ' common object together with the window itself.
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

    ''' <summary>
    ''' Conditions are answered by CSSharedFunctions' CustomCondition, which is run through the
    ''' library object with the function name and the window. When the parameters carry no window,
    ''' the first window of m_Common is passed instead.
    ''' </summary>
    Protected Overrides Function CustomCondition(ByVal FunctionName As String, ByVal Params As NonCS_Pricing.CustomPricingConditionParam) As Boolean
        Dim oWin As Window = CType(CType(Params, NonCS_Pricing.CustomPricingFunctionParam).Window, Window)
        If oWin Is Nothing Then
            oWin = CType(m_Common.Windows(0), Window)
        End If
        Return CType(LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomCondition",
            New Object() {FunctionName, oWin}), Boolean)
    End Function

    ''' <summary>
    ''' Applies at most one discount: the first available one whose name matches both the material
    ''' (vinyl or not) and the quote's price book, 7 or 8. The amount is the total price times the
    ''' discount's value, so a total of 2000 and a value of 0.05 add 100. With no quote, nothing is
    ''' applied.
    ''' </summary>
    Private Sub ApplyClientDiscounts(ByVal oC As VSACommon)
        Dim fTotalPrice As Single = GetTotalPrice(oC)
        ' Every later test reads the first window, so an empty window list ends the method without
        ' a discount.
        If oC.Windows.Count = 0 Then Exit Sub


        ' Material counts as vinyl when any client grouping has IntegrationID "Vinyl", or when the
        ' supplier check on the first window returns true.
        Dim Vinylmaterial As Boolean = False
        If Me.clientInfo IsNot Nothing AndAlso Me.clientInfo.Groupings IsNot Nothing Then

            For Each grp As ClientGrouping In Me.clientInfo.Groupings

                If grp.IntegrationID = "Vinyl" Then
                    Vinylmaterial = True
                End If

            Next grp

        End If

        If CSSharedFunctions.CC_IsSuppliedByManawa(oC.Windows(0)) Then

            Vinylmaterial = True

        End If
        ' Discounts apply only when the first window is a marketing or sales-tools item, or a
        ' discountable order-processing item.
        If CSSharedFunctions.CC_IsMarketingSalesTools(CType(oC.Windows(0), Window)) = True _
            Or CSSharedFunctions.CC_IsOrderProcessingDiscountable(CType(oC.Windows.Item(0), Window)) Then

            For Each oDiscount As NameValue.clsNamefValue In oC.AvailableDiscounts

                If LibraryObject.Quote IsNot Nothing Then
                    If oDiscount.Name = "VINYL2021" And
                       Vinylmaterial = True And
                       LibraryObject.Quote.PriceBook = 8 Then

                        ' Exit Sub stops at the first match, so a later matching discount in
                        ' AvailableDiscounts is never added.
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
    ''' Sums the common object's pricing modifiers, leaving out any of 999998 or more. For example,
    ''' 500, 250 and 999999 give 750.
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





End Class
