' Prices marketing materials, order-processing charges, Milenix order-change costs and field
' service visits for a window, using the back-end answers of its questions. Each method first
' picks a price column: 7 by default, 8 when a quote exists with a PriceBook other than 7. It then
' passes an item key, a table number and up to two qualifiers to LookupPricingAttr, or reads an
' amount typed into an addon question. OrderProcessingPrice and FieldServicePrice compute every
' charge they know on each call but return only the one named by strReturn. No method keeps state
' between calls; they read only the window passed in and LibraryObject.Quote.
Option Strict Off
Option Explicit On
Imports TormeVex
Imports System.Math

Public Class Pricing : Inherits GeneratedScript_Pricing


#Region "standard sub routines"



#End Region


#Region "config list price"


#End Region


#Region "Custom Value"

    '********** Custom Price Function End **********


#End Region

#Region "Price Sub Routines"

    ''' <summary>
    ''' The multiplier from lookup table 21 scales only the glass and purchased parts costs. The
    ''' other Milenix costs are added as entered.
    ''' </summary>
    Private Function MilenixOrderChangeCosts(ByVal oWindow As WeltaRia.Window) As Single

        ' Running total in Single; each addon amount is added in turn, so a missing addon
        ' contributes whatever ReturnWindowAddonPrice yields for it.
        Dim MilenixOrderChangeCostsTotal As Single = 0
        ' All seven Milenix cost addons are read from this one question group.
        Dim sInternalBackendCategory As String = "Internal Use"

        ' Price column selection: with no quote, or PriceBook 7, column 7 is used; any other
        ' PriceBook (for example 3) switches to column 8.
        Dim lastDigit As Single = 7
        If LibraryObject.Quote IsNot Nothing AndAlso LibraryObject.Quote.PriceBook <> 7 Then lastDigit = 8

        ' Table 21 is keyed on the fixed row "Yes" with "-" for both unused qualifiers, so one
        ' multiplier serves every window.
        Dim Multiplier As Single = oWindow.LookupPricingAttr("Yes", "21", "-", "-", lastDigit)

        ' Worked example: glass 100 with multiplier 1.2 adds 120, and drawings 50 then brings the
        ' total to 170.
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
    ''' Returns one marketing item's price: a table lookup picked by the item's windowset, scaled by
    ''' the item quantity and then by the Quantity question.
    ''' </summary>
    Protected Function MarketingMaterialsPrice(ByVal SourceWindow As Window, ByVal Params As NonCS_Pricing.CustomPricingValueParam) As Single

        ' Params must really be a CustomPricingFunctionParam; CType throws InvalidCastException
        ' otherwise.
        Dim oWin As Window = CType(CType(Params, NonCS_Pricing.CustomPricingFunctionParam).Window, Window)

        Dim CatalogPricing As Single = 0

        Dim lastDigit As Single = 7
        If LibraryObject.Quote IsNot Nothing AndAlso LibraryObject.Quote.PriceBook <> 7 Then lastDigit = 8

        ' The windowset name doubles as the item category that selects the lookup table below.
        Dim ItemType As String = SourceWindow.ParentWindowset.Name
        ' The three answers come from the question group named after SourceWindow's windowset, not
        ' from oWin.
        Dim CatalogType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, SourceWindow.ParentWindowset.Name, "Item", True)
        Dim CatalogItem As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, SourceWindow.ParentWindowset.Name, "Part Number", True)
        Dim ItemQuantity As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, SourceWindow.ParentWindowset.Name, "Item Quantity", True)
        Dim ItemMultiplier As Single

        ' Frac2Num turns the Item Quantity text into the numeric multiplier used after the lookup.
        ItemMultiplier = CSSharedFunctions.Frac2Num(ItemQuantity)

        ' Categories not listed here leave CatalogPricing at 0, and every later scaling keeps it
        ' 0.
        Select Case ItemType

            Case "Price Catalogs"
                ' Price Catalogs are keyed on the Item answer, whereas every other category is
                ' keyed on the Part Number answer.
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

            Case "Vinyl Corner Sections"
                Dim Glassquestion As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, SourceWindow.ParentWindowset.Name, "Glass", True)
                ' Vinyl corner sections are the only marketing items whose lookup also uses a
                ' qualifier, the Glass answer.
                CatalogPricing = oWin.LookupPricingAttr(CatalogItem, "15", Glassquestion, "-", lastDigit)

            Case "Display Bags / Covers"
                CatalogPricing = oWin.LookupPricingAttr(CatalogItem, "13", "-", "-", lastDigit)
            Case "Promotional Items"
                CatalogPricing = oWin.LookupPricingAttr(CatalogItem, "14", "-", "-", lastDigit)

        End Select

        ' Scaling by Item Quantity needs a non-Nothing quantity, an Item answer without "10/pk"
        ' and a non-zero multiplier; a zero multiplier leaves the price unscaled rather than
        ' zeroing it.
        If ItemQuantity IsNot Nothing Then

            If Not CatalogType.Contains("10/pk") = True _
            And Not ItemMultiplier = 0 Then

                ' Example: unit price 4 and Item Quantity "3" give 12.
                CatalogPricing = CatalogPricing * ItemMultiplier

            End If

        End If

        ' A second factor comes from the Quantity question in oWin's own group and defaults to 1
        ' when that group or question is absent.
        Dim Quantity As Single = 1
        Dim QuestionGroupName As String = oWin.ParentWindowset.Name.ToString
        If oWin.QuestionGroups.Item(QuestionGroupName) IsNot Nothing AndAlso oWin.QuestionGroups.Item(QuestionGroupName).Questions.Item("Quantity") IsNot Nothing Then
            Quantity = oWin.QuestionGroups.Item(QuestionGroupName).Questions.Item("Quantity").CurrentFloatValue
        End If
        ' Only quantities above 1 scale the price; 0 or fractions leave it as is. Continuing the
        ' example, Quantity 2 turns 12 into 24.
        If Quantity > 1 Then
            CatalogPricing *= Quantity

        End If

        Return CatalogPricing


    End Function

    ''' <summary>
    ''' Computes every order-processing charge that applies to SourceWindow and returns the one
    ''' named by strReturn.
    ''' </summary>
    Protected Function OrderProcessingPrice(ByVal SourceWindow As Window, ByVal Params As NonCS_Pricing.CustomPricingValueParam, ByVal strReturn As String) As Single

        ' ATTENTION: this sub is needed in order to price all the addon and change win products as well for the main products. 

        Dim TotalPrice As Single = 0

        'get our current window from the Params
        Dim oWin As Window = CType(CType(Params, NonCS_Pricing.CustomPricingFunctionParam).Window, Window)


        ' One holder per charge, all starting at 0, so a charge whose condition fails is returned
        ' as 0.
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

        ' Fixed row key for the per-mile table 18.
        Dim Bill2Address As String = "Yes"

        ' Delivery, region and charge-site answers are read from "Internal Use"; the base charge
        ' type is read from "Base Charge".
        Dim JobSiteDeliveryCharge As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Job Site Delivery Charge", True)
        Dim ResidentialDeliveryCharge As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Residential Delivery Charge", True)
        Dim OutofNormalRegionCharge As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Outside of Normal Region Charge", True)
        Dim ChargedAmountCharge As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Charged Amount", True)
        Dim BasewindowChargeType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Base Charge", "Base Charge Type", True)
        Dim BasewindowChargeSites As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Charges For", True)

        ' Each flag classifies SourceWindow as a charge product through CSSharedFunctions; Manawa
        ' is the order-change flag.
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

        ' Special job site pricing switches the qualifier for the delivery tables 16 and 17 from
        ' "-" to "Special".
        If specialJobSitePricing Then
            strSpecial = "Special"
        End If

        ' In Visual Basic a string compared with = Nothing is also true when empty, so blank
        ' answers count as absent here. If nothing applies, 0 is returned whatever strReturn asks
        ' for.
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


        ' Any answer containing "Truck" is itself the key into table 16; "Other" takes the
        ' manually entered amount instead.
        If JobSiteDeliveryCharge.Contains("Truck") Then

            dJobSiteDeliveryPrice = oWin.LookupPricingAttr(JobSiteDeliveryCharge, "16", strSpecial, "-", lastDigit)

        ElseIf JobSiteDeliveryCharge = "Other" Then
            dJobSiteDeliveryPrice = CSSharedFunctions.ReturnWindowAddonPrice(SourceWindow, "Internal Use", "Other Job Site Delivery Charge", False)

        End If
        ' Only the exact answer "Standard Charge" is priced from table 17.
        If ResidentialDeliveryCharge = "Standard Charge" Then

            dResidentialDeliveryPrice = oWin.LookupPricingAttr(ResidentialDeliveryCharge, "17", strSpecial, "-", lastDigit)

        ElseIf ResidentialDeliveryCharge = "Other" Then
            dResidentialDeliveryPrice = CSSharedFunctions.ReturnWindowAddonPrice(SourceWindow, "Internal Use", "Other Residential Delivery Charge", False)

        End If
        ' Mileage is charged only without special job site pricing: miles times the per-mile rate
        ' from table 18, for example 25 × 3.5 = 87.5.
        If OutofNormalRegionCharge = "Yes" And specialJobSitePricing = False Then

            Dim Miles As Single = 0

            Miles = CSSharedFunctions.ReturnWholeNumber(SourceWindow, "Internal Use", "Miles Outside of Normal Region", False)

            dMilesOutsideofNormalRegionPrice = Miles * oWin.LookupPricingAttr(Bill2Address, "18", "-", "-", lastDigit)

        End If

        If Manawa Then

            ' Order change, RMA, cancellation and drawing charges are all amounts entered in their
            ' own groups, not table lookups.
            dOrderChangeChargePrice = CSSharedFunctions.ReturnWindowAddonPrice(SourceWindow, "Order Change Charge", "Order Change Charge", False)

        End If

        If Rma Then

            dRMAPendingCredit = CSSharedFunctions.ReturnWindowAddonPrice(SourceWindow, "RMA", "RMA Pending Credit", False)

        End If
        If Mullcancelcharges Then

            dCancellationChargePrice = CSSharedFunctions.ReturnWindowAddonPrice(SourceWindow, "Cancellation Charge", "Cancellation Charge", False)

        End If

        If Basecharges Then
            ' Table 23 is keyed on the Charges For answer, with the base charge type as the first
            ' qualifier.
            dBaseChargePrice = oWin.LookupPricingAttr(BasewindowChargeSites, "23", BasewindowChargeType, "-", lastDigit)
            Dim stain As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Base Charge", "Color", True)
            ' For site "Manawa", type "Coating Color" and color "Custom", a second lookup with the
            ' qualifier "Custom" replaces the first result.
            If BasewindowChargeSites = "Manawa" And BasewindowChargeType = "Coating Color" And stain = "Custom" Then
                dBaseChargePrice = oWin.LookupPricingAttr(BasewindowChargeSites, "23", BasewindowChargeType, "Custom", lastDigit)
            End If
        End If

        If Drawingcharges Then
            dDrawingChargePrice = CSSharedFunctions.ReturnWindowAddonPrice(SourceWindow, "Drawing Charge", "Drawing Charge", False)

        End If

        ' A special delivery form and an additional charge both take their price from the same
        ' Charged Amount addon.
        If Specialdeliveryform Or Additionalcharges Then

            dChargedAmountPrice = CSSharedFunctions.ReturnWindowAddonPrice(SourceWindow, "Internal Use", "Charged Amount", False)

        End If

        ' Install assist and on-site performance testing share the Additional Charges addon.
        If InstallAssist Or OnSitePerformanceTesting Then

            dAdditionalPrice = CSSharedFunctions.ReturnWindowAddonPrice(SourceWindow, "Internal Use", "Additional Charges", False)


        End If

        ' strReturn must match one of these names exactly; any other name returns 0 even though
        ' every charge was computed.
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

    ''' <summary>
    ''' Toll, ferry and out-of-route charges are amounts entered on the window, read with the final
    ''' argument True, unlike the other addon reads here, which pass False.
    ''' </summary>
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
    ''' Prices a site visit from table 19 unless the visit is offered at no charge.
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

        ' Same price column rule as the other methods: 8 only when a quote exists with a PriceBook
        ' other than 7.
        Dim LastDigit As Single = 7

        If LibraryObject.Quote IsNot Nothing AndAlso LibraryObject.Quote.PriceBook <> 7 Then LastDigit = 8

        Dim Bill2Address As String = "Yes"
        Dim questioncollection As String

        questioncollection = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Internal Use", "Offer At No Charge", False)
        If SourceWindow.ParentWindowset.TreeID.ToString = "109" Then
            strMultiQuestion = "Field Service"
        End If

        ' Is Nothing, unlike = Nothing, does not match an empty string, so only an unset answer
        ' returns 0 here.
        If questioncollection Is Nothing Then
            Return 0
        End If

        ' Only the answer "No" is priced; "Yes" or any other answer leaves the visit at 0.
        If questioncollection = "No" Then
            SiteVisitPrice = oWin.LookupPricingAttr(Bill2Address, "19", "-", "-", LastDigit)
        End If

        ' Only "Site Visit Charge" returns the computed price; every other name returns 0.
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



#End Region
End Class
