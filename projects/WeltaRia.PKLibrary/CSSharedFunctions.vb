' Provides shared helpers over window objects. A family of CC_ condition functions each answers a
' yes/no question about one window, using the parent windowset name, the client's grouping IDs,
' question answers or cached attribute lookups. Other functions fetch quote and quote-line details
' through the API_ and JSON_ helpers and flatten them into pipe-separated strings. Small utilities
' cover question display names, numeric reads, fraction parsing, recursive sub-unit searches and
' tolerant Single comparison. Every attribute lookup here passes through PK_LookupAttribute, which
' stores each result in the shared mLookupValues array, and nothing in this class clears that
' array. The quote functions return empty strings rather than throwing when an input or a response
' part is missing.
Imports WeltaRia
Imports System.Web
Imports TormeVex.Miscellaneous
Imports System.Web.Script
Imports System.Web.Script.Serialization
Imports System.Net
Imports System.Text
Imports System.IO

''' <summary>
''' Callers use the Shared functions here directly on the class, without creating an instance.
''' </summary>
Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Memo of attribute lookups filled only by PK_LookupAttribute. It starts as Nothing and grows
    ''' by one entry for each distinct Group, Attr1, Attr2, Attr3 key. Being Shared, it is one array
    ''' for every window and every caller in the process.
    ''' </summary>
    Public Shared mLookupValues() As LimitationLookups
    Public Shared _IgnoreUserDimEntry As Boolean
    Public Shared bResetGlassSize As Boolean = True

#Region "Specific Custom Condition Functions for each Condtional Subtag declared"

#Region "CC_ Constants"
#End Region


    ''' <summary>
    ''' Returns True only when the parent windowset name exactly equals one of the seven charge or
    ''' delivery-form names listed. A Nothing window or any other name gives False.
    ''' </summary>
    Public Shared Function CC_IsChargesForApplicable(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then

            Select Case oWindow.ParentWindowset.Name

                Case "Drawing Charge", "Order Change Charge", "Cancellation Charge", _
                "Special Delivery Request Form", "Additional Charge", "Base Charge", "Job Site Delivery Requirements / Form"

                    Return True

            End Select
        End If

        Return False
    End Function

    ''' <summary>
    ''' Applies only on the job-site delivery form windowset. It is True when the low-clearance
    ''' question is answered "Yes" and its approval question holds anything other than "Yes",
    ''' including a blank answer.
    ''' </summary>
    Public Shared Function CC_IsNotApprovedLowClearances(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing Then
            Select Case oWindow.ParentWindowset.Name
                Case "Job Site Delivery Requirements / Form"
                    ' VB's And evaluates both backend lookups even when the first comparison is
                    ' already false.
                    If GetQuestionCurrentBackEndValue(oWindow, "Job Site Information", "Are There Any Low Clearances Less Than 13_6", True) = "Yes" _
                     And GetQuestionCurrentBackEndValue(oWindow, "Job Site Information", "Low Clearances Approval", True) <> "Yes" Then
                        Return True
                    End If
            End Select
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same shape as the low-clearance check, except that the trigger answer is "No": the route is
    ''' not free of truck-restricted roads and the approval is not "Yes".
    ''' </summary>
    Public Shared Function CC_IsNotApprovedRoadRestrictions(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing Then
            Select Case oWindow.ParentWindowset.Name
                Case "Job Site Delivery Requirements / Form"
                    If GetQuestionCurrentBackEndValue(oWindow, "Job Site Information", "Is the Route Free of Truck Restricted Roads", True) = "No" _
                     And GetQuestionCurrentBackEndValue(oWindow, "Job Site Information", "Route Free of Truck Restricted Roads Approval", True) <> "Yes" Then
                        Return True
                    End If
            End Select
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when seasonal road limits are answered "Yes" and their approval answer is anything but
    ''' "Yes"; other windowsets give False.
    ''' </summary>
    Public Shared Function CC_IsNotApprovedSeasonalRoadLimits(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing Then
            Select Case oWindow.ParentWindowset.Name
                Case "Job Site Delivery Requirements / Form"
                    If GetQuestionCurrentBackEndValue(oWindow, "Job Site Information", "Is the Route Affected by Seasonal Road Limits", True) = "Yes" _
                     And GetQuestionCurrentBackEndValue(oWindow, "Job Site Information", "Route Affected by Seasonal Road Limits Approval", True) <> "Yes" Then
                        Return True
                    End If
            End Select
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when time restrictions are answered "Yes" and their approval answer is anything but
    ''' "Yes"; other windowsets give False.
    ''' </summary>
    Public Shared Function CC_IsNotApprovedLocationTimeRestrictions(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing Then
            Select Case oWindow.ParentWindowset.Name
                Case "Job Site Delivery Requirements / Form"
                    If GetQuestionCurrentBackEndValue(oWindow, "Job Site Information", "Is the Location Affected by Time Restrictions", True) = "Yes" _
                     And GetQuestionCurrentBackEndValue(oWindow, "Job Site Information", "Location Affected by Time Restrictions Approval", True) <> "Yes" Then
                        Return True
                    End If
            End Select
        End If
        Return False
    End Function


    ''' <summary>
    ''' Exact name test on the parent windowset; a Nothing window gives False.
    ''' </summary>
    Public Shared Function CC_IsPriceCatalogs(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing Then
            If oWindow.ParentWindowset.Name = "Price Catalogs" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Exact name test on the parent windowset; a Nothing window gives False.
    ''' </summary>
    Public Shared Function CC_IsCatalogsBrochures(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing Then
            If oWindow.ParentWindowset.Name = "Catalogs / Brochures" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reads the "Part Number" answer from the question group named after the window's own
    ''' windowset. It returns True when attribute group "39", with that part number and "-" for both
    ''' remaining keys, yields the string "True". The lookup goes through the PK_LookupAttribute
    ''' memo, so repeated calls for the same part reuse the first answer.
    ''' </summary>
    Public Shared Function CC_IsSuppliedByManawa(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing Then

            For Each oAWindow As AWindow In oWindow.ParentWindowset.Windows

                Dim strPartNumber As String

                strPartNumber = GetQuestionCurrentBackEndValue(oWindow, oWindow.ParentWindowset.Name, "Part Number", True)

                If PK_LookupAttribute(oWindow, "39", strPartNumber, "-", "-") = "True" Then
                    Return True
                End If

            Next

        End If

        Return False
    End Function

    ''' <summary>
    ''' Scans the client's grouping list for the IntegrationID "Vinyl". AndAlso short-circuits to
    ''' False when the window, its clientInfo or the Groupings list is Nothing. The group checks
    ''' that follow use the same scan with other IDs.
    ''' </summary>
    Public Shared Function CC_IsVinylOnlyCustomer(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing AndAlso Not oWindow.clientInfo Is Nothing AndAlso Not oWindow.clientInfo.Groupings Is Nothing Then

            For Each clientGroup As TormeVex.ClientGrouping In oWindow.clientInfo.Groupings

                If clientGroup.IntegrationID = "Vinyl" Then
                    Return True
                End If

            Next

        End If

        Return False

    End Function






    ''' <summary>
    ''' Same grouping scan, matching the ID "SCA".
    ''' </summary>
    Public Shared Function CC_IsContractorGroupA(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing AndAlso Not oWindow.clientInfo Is Nothing AndAlso Not oWindow.clientInfo.Groupings Is Nothing Then

            For Each clientGroup As TormeVex.ClientGrouping In oWindow.clientInfo.Groupings

                If clientGroup.IntegrationID = "SCA" Then
                    Return True
                End If

            Next

        End If

        Return False

    End Function

    ''' <summary>
    ''' Same grouping scan, matching the ID "SCB".
    ''' </summary>
    Public Shared Function CC_IsContractorGroupB(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing AndAlso Not oWindow.clientInfo Is Nothing AndAlso Not oWindow.clientInfo.Groupings Is Nothing Then

            For Each clientGroup As TormeVex.ClientGrouping In oWindow.clientInfo.Groupings

                If clientGroup.IntegrationID = "SCB" Then
                    Return True
                End If

            Next

        End If

        Return False

    End Function

    ''' <summary>
    ''' Same grouping scan; either of the two IDs qualifies.
    ''' </summary>
    Public Shared Function CC_IsForgentAuthorized(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing AndAlso Not oWindow.clientInfo Is Nothing AndAlso Not oWindow.clientInfo.Groupings Is Nothing Then

            For Each clientGroup As TormeVex.ClientGrouping In oWindow.clientInfo.Groupings

                If clientGroup.IntegrationID = "FORGENT" Or clientGroup.IntegrationID = "FPLUS" Then
                    Return True
                End If

            Next

        End If

        Return False

    End Function

    ''' <summary>
    ''' Same grouping scan, matching the ID "IASP".
    ''' </summary>
    Public Shared Function CC_IsInstallAssistSpecialPrice(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing AndAlso Not oWindow.clientInfo Is Nothing AndAlso Not oWindow.clientInfo.Groupings Is Nothing Then

            For Each clientGroup As TormeVex.ClientGrouping In oWindow.clientInfo.Groupings

                If clientGroup.IntegrationID = "IASP" Then
                    Return True
                End If

            Next

        End If

        Return False

    End Function

    ''' <summary>
    ''' Limited to five charge windowsets, which are the charge names accepted by
    ''' CC_IsChargesForApplicable without its two delivery forms. It is True only when the Internal
    ''' Use "Charged Amount Type" answer is exactly "List". AndAlso keeps ParentWindowset from being
    ''' read for a Nothing window, while the Or chain inside still evaluates every name comparison.
    ''' </summary>
    Public Shared Function CC_IsOrderProcessingDiscountable(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing AndAlso (oWindow.ParentWindowset.Name = "Order Change Charge" Or oWindow.ParentWindowset.Name = "Cancellation Charge" Or oWindow.ParentWindowset.Name = "Drawing Charge" Or oWindow.ParentWindowset.Name = "Additional Charge" Or oWindow.ParentWindowset.Name = "Base Charge") Then
            Dim strPriceType As String = GetQuestionCurrentBackEndValue(oWindow, "Internal Use", "Charged Amount Type", True)

            If strPriceType = "List" Then
                Return True
            End If
        End If

        Return False

    End Function

    Public Shared Function CC_IsJobSite(ByVal oWindow As WeltaRia.Window) As Boolean

        Return False

    End Function


    ''' <summary>
    ''' The single-name checks from here on each compare the parent windowset name with one fixed
    ''' string and give False for a Nothing window.
    ''' </summary>
    Public Shared Function CC_IsCharges(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing AndAlso oWindow.ParentWindowset.Name = "Charges" Then
            Return True
        End If

        Return False

    End Function

    Public Shared Function CC_IsOrderChangeCharge(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing AndAlso oWindow.ParentWindowset.Name = "Order Change Charge" Then
            Return True
        End If

        Return False

    End Function



    Public Shared Function CC_IsInstallAssist(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing AndAlso oWindow.ParentWindowset.Name = "Installation Consulting Form" Then
            Return True
        End If

        Return False

    End Function

    Public Shared Function CC_IsOnSitePerformanceTesting(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing AndAlso oWindow.ParentWindowset.Name = "On-Site Performance Testing Form" Then
            Return True
        End If

        Return False

    End Function

	''' <summary>
	''' Exact match on "Reship"; any other windowset name gives False.
	''' </summary>
	Public Shared Function CC_IsReship(ByVal oWindow As WeltaRia.Window) As Boolean

		If Not oWindow Is Nothing AndAlso oWindow.ParentWindowset.Name = "Reship" Then
			Return True
		End If

		Return False

	End Function


    Public Shared Function CC_IsCancellationCharge(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing AndAlso oWindow.ParentWindowset.Name = "Cancellation Charge" Then
            Return True
        End If

        Return False
    End Function

	Public Shared Function CC_IsDrawingCharge(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing AndAlso oWindow.ParentWindowset.Name = "Drawing Charge" Then
            Return True
        End If

        Return False

    End Function

	Public Shared Function CC_IsBaseCharge(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing AndAlso oWindow.ParentWindowset.Name = "Base Charge" Then
            Return True
        End If

        Return False

    End Function

	Public Shared Function CC_IsAdditionalCharge(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing AndAlso oWindow.ParentWindowset.Name = "Additional Charge" Then
            Return True
        End If

        Return False
    End Function

	Public Shared Function CC_IsSpecialDeliveryForm(ByVal oWindow As WeltaRia.Window) As Boolean

		If Not oWindow Is Nothing AndAlso oWindow.ParentWindowset.Name = "Special Delivery Request Form" Then
			Return True
		End If

		Return False
	End Function

    ''' <summary>
    ''' The fourteen marketing windowset names listed return True, and Case Else returns False for
    ''' any other name. The final Return is reached only when the window is Nothing.
    ''' </summary>
    Public Shared Function CC_IsMarketingSalesTools(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing Then

            Select Case oWindow.ParentWindowset.Name
                Case "Price Catalogs", "Catalogs / Brochures", "Mailers / Postcards", "Sell Sheets", "Binders / Folders", _
                     "Color & Stain Samples", "Hand Samples", "T-Wall Display Boards", "Other Displays / Display Parts", _
                     "Vinyl Corner Sections", "Display Bags / Covers", "Promotional Items", "Other Marketing Items", "Tower Post"
                    Return True
                Case Else
                    Return False
            End Select

        End If

        Return False


    End Function
    
    ''' <summary>
    ''' Same grouping scan, matching the ID "GJSD".
    ''' </summary>
    Public Shared Function CC_SpecialJobsitePricing(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing AndAlso Not oWindow.clientInfo Is Nothing AndAlso Not oWindow.clientInfo.Groupings Is Nothing Then

            For Each clientGroup As TormeVex.ClientGrouping In oWindow.clientInfo.Groupings
                If clientGroup.IntegrationID = "GJSD" Then
                    Return True
                End If
            Next

        End If

        Return False

    End Function


    ''' <summary>
    ''' Asks whether a 5-piece package exists for the current part. The windowset name selects an
    ''' attribute group, and PK_LookupAttribute(group, part, "5", "-") must return "True". For
    ''' example, on "Sell Sheets" with part number P, the call looks up group "21" with P, "5" and
    ''' "-". The five functions after this differ only in the quantity string.
    ''' </summary>
    Public Shared Function CC_IsPackageQty5PiecesAvailable(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim pkgCategory As String = ""
            Dim strCurrentItem As String
            ' CType(False, String) yields the text "False", so the result stays False unless the
            ' lookup returns exactly "True".
            Dim pkgQtyOptions As String = CType(False, String)
            Dim pkgQty As String
            Dim strOrderType As String = ""
            Dim strPartNumber As String

            'Get Packaging Attributes based on the Order Type
            strOrderType = oWindow.ParentWindowset.Name

            ' Both answers are read from the question group whose name equals the windowset name.
            strCurrentItem = GetQuestionCurrentBackEndValue(oWindow, strOrderType, "Item", True)
            strPartNumber = GetQuestionCurrentBackEndValue(oWindow, strOrderType, "Part Number", True)

            ' "Price Catalogs" maps to "N/A", and any name not listed leaves the group empty; both
            ' cases skip the lookup and return False.
            If oWindow.ParentWindowset.Name = "Price Catalogs" Then
                pkgCategory = "N/A"
            ElseIf oWindow.ParentWindowset.Name = "Catalogs / Brochures" Then
                pkgCategory = "16"
            ElseIf oWindow.ParentWindowset.Name = "Mailers / Postcards" Then
                pkgCategory = "19"
            ElseIf oWindow.ParentWindowset.Name = "Sell Sheets" Then
                pkgCategory = "21"
            ElseIf oWindow.ParentWindowset.Name = "Promotional Items" Then
                pkgCategory = "35"
            ElseIf oWindow.ParentWindowset.Name = "Other Marketing Items" Then
                pkgCategory = "23"
            End If

            pkgQty = "5"

            'Lookup Attribute Value
            If pkgCategory <> "" And pkgCategory <> "N/A" Then
                ' The last key is always "-", so cache entries for different quantities differ
                ' only in Attr2.
                pkgQtyOptions = PK_LookupAttribute(oWindow, pkgCategory, strPartNumber, pkgQty, "-")

                If pkgQtyOptions = "True" Then
                    Return True
                End If
            End If

        End If

        Return False

    End Function


    ''' <summary>
    ''' Same as the 5-piece check with the quantity key "10".
    ''' </summary>
    Public Shared Function CC_IsPackageQty10PiecesAvailable(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim pkgCategory As String = ""
            Dim strCurrentItem As String
            Dim pkgQtyOptions As String = CType(False, String)
            Dim pkgQty As String
            Dim strOrderType As String = ""
            Dim strPartNumber As String

            'Get Packaging Attributes based on the Order Type
            strOrderType = oWindow.ParentWindowset.Name

            strCurrentItem = GetQuestionCurrentBackEndValue(oWindow, strOrderType, "Item", True)
            strPartNumber = GetQuestionCurrentBackEndValue(oWindow, strOrderType, "Part Number", True)

            If oWindow.ParentWindowset.Name = "Price Catalogs" Then
                pkgCategory = "N/A"
            ElseIf oWindow.ParentWindowset.Name = "Catalogs / Brochures" Then
                pkgCategory = "16"
            ElseIf oWindow.ParentWindowset.Name = "Mailers / Postcards" Then
                pkgCategory = "19"
            ElseIf oWindow.ParentWindowset.Name = "Sell Sheets" Then
                pkgCategory = "21"
            ElseIf oWindow.ParentWindowset.Name = "Promotional Items" Then
                pkgCategory = "35"
            ElseIf oWindow.ParentWindowset.Name = "Other Marketing Items" Then
                pkgCategory = "23"
            End If

            pkgQty = "10"

            'Lookup Attribute Value
            If pkgCategory <> "" And pkgCategory <> "N/A" Then
                pkgQtyOptions = PK_LookupAttribute(oWindow, pkgCategory, strPartNumber, pkgQty, "-")

                If pkgQtyOptions = "True" Then
                    Return True
                End If
            End If

        End If

        Return False

    End Function


    ''' <summary>
    ''' Same as the 5-piece check with the quantity key "25".
    ''' </summary>
    Public Shared Function CC_IsPackageQty25PiecesAvailable(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim pkgCategory As String = ""
            Dim strCurrentItem As String
            Dim pkgQtyOptions As String = CType(False, String)
            Dim pkgQty As String
            Dim strOrderType As String = ""
            Dim strPartNumber As String

            'Get Packaging Attributes based on the Order Type
            strOrderType = oWindow.ParentWindowset.Name

            strCurrentItem = GetQuestionCurrentBackEndValue(oWindow, strOrderType, "Item", True)
            strPartNumber = GetQuestionCurrentBackEndValue(oWindow, strOrderType, "Part Number", True)

            If oWindow.ParentWindowset.Name = "Price Catalogs" Then
                pkgCategory = "N/A"
            ElseIf oWindow.ParentWindowset.Name = "Catalogs / Brochures" Then
                pkgCategory = "16"
            ElseIf oWindow.ParentWindowset.Name = "Mailers / Postcards" Then
                pkgCategory = "19"
            ElseIf oWindow.ParentWindowset.Name = "Sell Sheets" Then
                pkgCategory = "21"
            ElseIf oWindow.ParentWindowset.Name = "Promotional Items" Then
                pkgCategory = "35"
            ElseIf oWindow.ParentWindowset.Name = "Other Marketing Items" Then
                pkgCategory = "23"
            End If

            pkgQty = "25"

            'Lookup Attribute Value
            If pkgCategory <> "" And pkgCategory <> "N/A" Then
                pkgQtyOptions = PK_LookupAttribute(oWindow, pkgCategory, strPartNumber, pkgQty, "-")

                If pkgQtyOptions = "True" Then
                    Return True
                End If
            End If

        End If

        Return False

    End Function


    ''' <summary>
    ''' Same as the 5-piece check with the quantity key "50".
    ''' </summary>
    Public Shared Function CC_IsPackageQty50PiecesAvailable(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim pkgCategory As String = ""
            Dim strCurrentItem As String
            Dim pkgQtyOptions As String = CType(False, String)
            Dim pkgQty As String
            Dim strOrderType As String = ""
            Dim strPartNumber As String

            'Get Packaging Attributes based on the Order Type
            strOrderType = oWindow.ParentWindowset.Name

            strCurrentItem = GetQuestionCurrentBackEndValue(oWindow, strOrderType, "Item", True)
            strPartNumber = GetQuestionCurrentBackEndValue(oWindow, strOrderType, "Part Number", True)

            If oWindow.ParentWindowset.Name = "Price Catalogs" Then
                pkgCategory = "N/A"
            ElseIf oWindow.ParentWindowset.Name = "Catalogs / Brochures" Then
                pkgCategory = "16"
            ElseIf oWindow.ParentWindowset.Name = "Mailers / Postcards" Then
                pkgCategory = "19"
            ElseIf oWindow.ParentWindowset.Name = "Sell Sheets" Then
                pkgCategory = "21"
            ElseIf oWindow.ParentWindowset.Name = "Promotional Items" Then
                pkgCategory = "35"
            ElseIf oWindow.ParentWindowset.Name = "Other Marketing Items" Then
                pkgCategory = "23"
            End If

            pkgQty = "50"

            'Lookup Attribute Value
            If pkgCategory <> "" And pkgCategory <> "N/A" Then
                pkgQtyOptions = PK_LookupAttribute(oWindow, pkgCategory, strPartNumber, pkgQty, "-")

                If pkgQtyOptions = "True" Then
                    Return True
                End If
            End If

        End If

        Return False

    End Function


    ''' <summary>
    ''' Same as the 5-piece check with the quantity key "60".
    ''' </summary>
    Public Shared Function CC_IsBoxQty60PiecesAvailable(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim pkgCategory As String = ""
            Dim strCurrentItem As String
            Dim pkgQtyOptions As String = CType(False, String)
            Dim pkgQty As String
            Dim strOrderType As String = ""
            Dim strPartNumber As String

            'Get Packaging Attributes based on the Order Type
            strOrderType = oWindow.ParentWindowset.Name

            strCurrentItem = GetQuestionCurrentBackEndValue(oWindow, strOrderType, "Item", True)
            strPartNumber = GetQuestionCurrentBackEndValue(oWindow, strOrderType, "Part Number", True)

            If oWindow.ParentWindowset.Name = "Price Catalogs" Then
                pkgCategory = "N/A"
            ElseIf oWindow.ParentWindowset.Name = "Catalogs / Brochures" Then
                pkgCategory = "16"
            ElseIf oWindow.ParentWindowset.Name = "Mailers / Postcards" Then
                pkgCategory = "19"
            ElseIf oWindow.ParentWindowset.Name = "Sell Sheets" Then
                pkgCategory = "21"
            ElseIf oWindow.ParentWindowset.Name = "Promotional Items" Then
                pkgCategory = "35"
            ElseIf oWindow.ParentWindowset.Name = "Other Marketing Items" Then
                pkgCategory = "23"
            End If

            pkgQty = "60"

            'Lookup Attribute Value
            If pkgCategory <> "" And pkgCategory <> "N/A" Then
                pkgQtyOptions = PK_LookupAttribute(oWindow, pkgCategory, strPartNumber, pkgQty, "-")

                If pkgQtyOptions = "True" Then
                    Return True
                End If
            End If

        End If

        Return False

    End Function


    ''' <summary>
    ''' Same as the 5-piece check with the quantity key "100".
    ''' </summary>
    Public Shared Function CC_IsPackageQty100PiecesAvailable(ByVal oWindow As WeltaRia.Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim pkgCategory As String = ""
            Dim strCurrentItem As String
            Dim pkgQtyOptions As String = CType(False, String)
            Dim pkgQty As String
            Dim strOrderType As String = ""
            Dim strPartNumber As String

            'Get Packaging Attributes based on the Order Type
            strOrderType = oWindow.ParentWindowset.Name

            strCurrentItem = GetQuestionCurrentBackEndValue(oWindow, strOrderType, "Item", True)
            strPartNumber = GetQuestionCurrentBackEndValue(oWindow, strOrderType, "Part Number", True)

            If oWindow.ParentWindowset.Name = "Price Catalogs" Then
                pkgCategory = "N/A"
            ElseIf oWindow.ParentWindowset.Name = "Catalogs / Brochures" Then
                pkgCategory = "16"
            ElseIf oWindow.ParentWindowset.Name = "Mailers / Postcards" Then
                pkgCategory = "19"
            ElseIf oWindow.ParentWindowset.Name = "Sell Sheets" Then
                pkgCategory = "21"
            ElseIf oWindow.ParentWindowset.Name = "Promotional Items" Then
                pkgCategory = "35"
            ElseIf oWindow.ParentWindowset.Name = "Other Marketing Items" Then
                pkgCategory = "23"
            End If

            pkgQty = "100"

            'Lookup Attribute Value
            If pkgCategory <> "" And pkgCategory <> "N/A" Then
                pkgQtyOptions = PK_LookupAttribute(oWindow, pkgCategory, strPartNumber, pkgQty, "-")

                If pkgQtyOptions = "True" Then
                    Return True
                End If
            End If

        End If

        Return False

    End Function

#End Region





    ''' <summary>
    ''' Resolves an order number to its quote ID, fetches that quote's parent information, and
    ''' returns "NUMBER|ID" with both parts upper-cased. For example, QuoteNumber "q-10" and QuoteId
    ''' "ab12" give "Q-10|AB12". A blank order number or a missing quote ID returns "". A missing
    ''' parent response or key leaves that side blank, so "|" or "Q-10|" are possible results.
    ''' </summary>
    Public Shared Function LookupParentQuoteInfo(ByVal oWindow As WeltaRia.Window, ByVal strOriginalOrderNumber As String) As String
        Dim strResult As String = ""
        If strOriginalOrderNumber <> "" Then
            ' oWindow is dereferenced here, so it must not be Nothing whenever an order number is
            ' supplied.
            Dim strQuoteID As String = API_GetQuoteID(oWindow.LibraryObject, strOriginalOrderNumber)
            If Not String.IsNullOrEmpty(strQuoteID) Then
                Dim objParentQuoteInfo As Object
                objParentQuoteInfo = API_GetParentQuoteInfo(oWindow.LibraryObject, strQuoteID)
                Dim objValue As Object = Nothing
                Dim strParentQuoteNumber As String = ""
                Dim strParentQuoteID As String = ""
                If objParentQuoteInfo IsNot Nothing Then
                    objValue = JSON_GetFirstValueByKey("QuoteNumber", objParentQuoteInfo)
                    If objValue IsNot Nothing Then
                        strParentQuoteNumber = objValue.ToString.ToUpper
                    End If
                    objValue = JSON_GetFirstValueByKey("QuoteId", objParentQuoteInfo)
                    If objValue IsNot Nothing Then
                        strParentQuoteID = objValue.ToString.ToUpper
                    End If
                End If
                strResult = strParentQuoteNumber + "|" + strParentQuoteID
            End If
        End If
        Return strResult
    End Function

    ''' <summary>
    ''' Finds one line of a quote and returns eight pipe-separated fields in the order
    ''' RoomComment|MfgBranch|Description|Qty|ShippingVolume|OEM|Dealer|PONumber. Any failed step
    ''' returns "": a blank quote number, a non-integer master or line number, no quote, no quote
    ''' Id, no lines, or no matching line. A missing individual field only leaves its own slot
    ''' empty.
    ''' </summary>
    Public Shared Function LookupLineInfo(ByVal oWindow As WeltaRia.Window, ByVal strQuoteNumber As String, ByVal strLineItemMasterNumber As String, ByVal strQuoteLineNumber As String) As String
        Dim strResult As String = ""

        Dim iLineItemMasterNumber As Integer = 0
        Dim iQuoteLineNumber As Integer = 0
        ' VB's And evaluates all three tests, so both TryParse calls run even when the quote
        ' number is blank. Integer.TryParse accepts leading zeros and surrounding spaces.
        If strQuoteNumber <> "" And Integer.TryParse(strLineItemMasterNumber, iLineItemMasterNumber) And Integer.TryParse(strQuoteLineNumber, iQuoteLineNumber) Then
            Dim objQuoteInfo As Object
            objQuoteInfo = API_GetQuoteInfo(oWindow.LibraryObject, strQuoteNumber)
            If Not objQuoteInfo Is Nothing Then

                Dim strQuoteID As String = ""
                Dim strPONumber As String = ""

                Dim objValue As Object = Nothing
                ' The quote is fetched by number, but its child lines are fetched by the "Id" read
                ' here, so an empty Id ends the search.
                objValue = JSON_GetFirstValueByKey("Id", objQuoteInfo)
                If objValue IsNot Nothing Then
                    strQuoteID = objValue.ToString
                End If
                objValue = JSON_GetFirstValueByKey("PONumber", objQuoteInfo)
                If objValue IsNot Nothing Then
                    strPONumber = objValue.ToString
                End If

                ' Try to find the line
                If Not String.IsNullOrEmpty(strQuoteID) Then
                    Dim objLines As Object = API_GetQuoteChildLines(oWindow.LibraryObject, strQuoteID)
                    If Not objLines Is Nothing Then
                        'get strFullLineNumber
                        Dim strFullLineNumber As String = iLineItemMasterNumber.ToString + "-" + iQuoteLineNumber.ToString
                        ' The line key is built from the parsed integers. For example, master "
                        ' 02" and line "5" become "2-5", so leading zeros or spaces in the inputs
                        ' do not stop a match.
                        Dim objLine As Object = JSON_GetFirstNodeKeyValue("FullLineNumber", strFullLineNumber, objLines)
                        If objLine IsNot Nothing Then
                            Dim bShippingVolumeFound As Boolean
                            Dim bPropBranch As Boolean
                            Dim fValue As Single = 0.0

                            Dim strRoomComment As String = ""
                            Dim strDescription As String = ""
                            Dim strQty As String = ""
                            Dim strOEM As String = ""
                            Dim strDealer As String = ""
                            Dim strMfgBranch As String = ""
                            Dim strShippingVolume As String = ""

                            objValue = JSON_GetFirstValueByKey("RoomComment", objLine)
                            If objValue IsNot Nothing Then
                                strRoomComment = objValue.ToString
                            End If

                            objValue = JSON_GetFirstValueByKey("Description", objLine)
                            If objValue IsNot Nothing Then
                                strDescription = objValue.ToString
                            End If

                            ' Numeric fields go through Single.TryParse and back to text, so
                            ' "12.50" comes out as "12.5". A value that does not parse leaves the
                            ' field empty. fValue is shared across fields but is used only after a
                            ' successful parse.
                            objValue = JSON_GetFirstValueByKey("Quantity", objLine)
                            If objValue IsNot Nothing _
                            AndAlso Single.TryParse(objValue.ToString, fValue) Then
                                strQty = fValue.ToString
                            End If

                            'get OEM
                            objValue = JSON_GetFirstValueByKey("PriceFields", objLine)
                            ' The OEM price is the nested PriceFields, Manufacturer, Price value.
                            ' A missing level at any depth leaves strOEM empty.
                            If objValue IsNot Nothing Then
                                objValue = JSON_GetFirstValueByKey("Manufacturer", objValue)
                                If objValue IsNot Nothing Then
                                    objValue = JSON_GetFirstValueByKey("Price", objValue)
                                    If objValue IsNot Nothing _
                                    AndAlso Single.TryParse(objValue.ToString, fValue) Then
                                        strOEM = fValue.ToString
                                    End If
                                End If
                            End If

                            'get Dealer
                            objValue = JSON_GetFirstValueByKey("PriceFields", objLine)
                            ' The dealer price follows the same PriceFields path under "Dealer",
                            ' read again from the line rather than reused from the OEM step.
                            If objValue IsNot Nothing Then
                                objValue = JSON_GetFirstValueByKey("Dealer", objValue)
                                If objValue IsNot Nothing Then
                                    objValue = JSON_GetFirstValueByKey("Price", objValue)
                                    If objValue IsNot Nothing _
                                    AndAlso Single.TryParse(objValue.ToString, fValue) Then
                                        strDealer = fValue.ToString
                                    End If
                                End If
                            End If

                            'get Manufacturing Branch
                            bPropBranch = False
                            bShippingVolumeFound = False

                            ' With both flags False, the properties call runs and fills Branch and
                            ' ShippingVolume from a second child-lines source, matched on the same
                            ' full line number.
                            If (Not bPropBranch) Or (Not bShippingVolumeFound) Then
                                'Properties
                                Dim objProps As Object = API_Milenix_GetQuoteChildLines(oWindow.LibraryObject, strQuoteID)
                                If Not objProps Is Nothing Then
                                    'get strFullLineNumber
                                    Dim objProp As Object = JSON_GetFirstNodeKeyValue("FullLineNumber", strFullLineNumber, objProps)
                                    If objProp IsNot Nothing Then
                                        If Not bPropBranch Then
                                            objValue = JSON_GetFirstValueByKey("Branch", objProp)
                                            If objValue IsNot Nothing Then
                                                strMfgBranch = objValue.ToString
                                            End If
                                        End If
                                        If Not bShippingVolumeFound Then
                                            objValue = JSON_GetFirstValueByKey("ShippingVolume", objProp)
                                            If objValue IsNot Nothing _
                                            AndAlso Single.TryParse(objValue.ToString, fValue) Then
                                                ' ShippingVolume is normalized through Single the
                                                ' same way as Quantity and the prices.
                                                strShippingVolume = fValue.ToString
                                            End If
                                        End If
                                    End If
                                End If

                            End If

                            ' Example result: "Kitchen|B1|Casement|2|1.5|100|80|PO-7". Empty
                            ' fields keep their separators, so callers can split on "|" and always
                            ' get eight parts.
                            strResult = strRoomComment + "|" + strMfgBranch + "|" + strDescription + "|" + strQty + "|" + strShippingVolume + "|" + strOEM + "|" + strDealer + "|" + strPONumber + ""

                        End If
                    End If
                End If
            End If
        End If
        Return strResult

    End Function


    ''' <summary>
    ''' Reads ResellLeadTime for the item master row whose Code equals the part number. Single
    ''' quotes in the part number are doubled before the value is placed in the SQL text. The
    ''' function returns "UNKNOWN" when no table or no rows come back, and with several rows the
    ''' loop leaves the last row's value. strPartNumber is passed ByRef but is not changed here.
    ''' </summary>
    Public Shared Function PKLeadTimePartData(ByVal oWindow As WeltaRia.Window, ByRef strPartNumber As String) As String

        PKLeadTimePartData = ""

        Dim strReturnValue As String = "UNKNOWN"

        Dim strSQL As New System.Text.StringBuilder

        Dim oAttributeDataTable As DataTable = Nothing

        strSQL.Append("SELECT ResellLeadTime FROM Milenix_ItemMasters WHERE Code = '" + Replace(strPartNumber, "'", "''") + "'")

        ' FillAttributeDataset is expected to assign the table through its argument; a table that
        ' stays Nothing is handled by the check below.
        FillAttributeDataset(strSQL.ToString, oAttributeDataTable, oWindow.LibraryObject)

        If Not oAttributeDataTable Is Nothing AndAlso oAttributeDataTable.Rows.Count > 0 Then

            For Each oDR As DataRow In oAttributeDataTable.Rows
                strReturnValue = oDR.Item("ResellLeadTime").ToString
            Next
        End If

        PKLeadTimePartData = strReturnValue

    End Function



    ''' <summary>
    ''' Appends the suffix after a space unless the display name already contains it anywhere, so
    ''' repeated calls are idempotent. For example, "Width" with "(mm)" becomes "Width (mm)", and a
    ''' second call leaves it unchanged. A Nothing or empty suffix changes nothing.
    ''' </summary>
    Public Shared Sub AppendDisplayName(ByRef oQuestion As Question, ByVal strAppendDisplayName As String)
        If oQuestion Is Nothing Then Exit Sub

        If Not strAppendDisplayName Is Nothing AndAlso strAppendDisplayName <> "" AndAlso Not oQuestion.DisplayName.Contains(strAppendDisplayName) Then
            oQuestion.DisplayName += " " + strAppendDisplayName
        End If
    End Sub


    ''' <summary>
    ''' Adds the fixed date-format hint to the display name once, then the optional suffix once,
    ''' using the same contains test as AppendDisplayName, so repeated calls leave the name
    ''' unchanged.
    ''' </summary>
    Public Shared Sub ValidateDate(ByRef oQuestion As Question, ByVal strAppendDisplayName As String)
        If oQuestion Is Nothing Then Exit Sub

        Dim QuestionDisplayName As String = "(in DD/MM/YYYY form)"

        If Not oQuestion.DisplayName.Contains(QuestionDisplayName) Then
            oQuestion.DisplayName += " " + QuestionDisplayName
        End If

        If Not strAppendDisplayName Is Nothing AndAlso strAppendDisplayName <> "" AndAlso Not oQuestion.DisplayName.Contains(strAppendDisplayName) Then
            oQuestion.DisplayName += " " + strAppendDisplayName
        End If

        Dim strDate As String = oQuestion.CurrentStringValue

        ' A value equal to the placeholder text is treated as not yet entered and ends the sub
        ' here.
        If strDate = "DD/MM/YYYY" Then Exit Sub

        If IsNumeric(strDate) Then

            Dim bResult As Boolean
            Dim strName As String = ""
            Dim dt As String = ""

            bResult = True

            Try
                dt = CDate(strDate)
            Catch
                bResult = False
            End Try

            If bResult = False Then Exit Sub

            dt = CDate(strDate)

        End If

    End Sub




#Region "QA API Information Subs and Functions"


    ''' <summary>
    ''' Reads a question's float value from the named group and returns it as a Single. The result
    ''' is 0 when the group or question is missing, or when bCheckVisibility is True and the
    ''' question is hidden. With bCheckVisibility False, visibility is ignored.
    ''' </summary>
    Public Shared Function ReturnWholeNumber(ByVal oWindow As WeltaRia.Window, ByVal strQuestionGroup As String, ByVal strQuestion As String, ByVal bCheckVisibility As Boolean)

        Dim fNumber As Single = 0

        Dim oQG As QuestionGroup = oWindow.QuestionGroups.Item(strQuestionGroup)

        If Not oQG Is Nothing Then

            Dim oQ As Question = oQG.Questions.Item(strQuestion)

            If Not oQ Is Nothing AndAlso ((oQ.Visible And bCheckVisibility) Or bCheckVisibility = False) Then
                ' The float is turned into text and checked with IsNumeric, then converted through
                ' Decimal. A failed conversion leaves the result at 0.
                Dim strNumber As String = CStr(oQ.CurrentFloatValue)

                If IsNumeric(strNumber) Then

                    Dim bResult As Boolean


                    bResult = True
                    Try
                        fNumber = Convert.ToSingle(CDec(strNumber))
                    Catch
                        bResult = False
                    End Try

                    If bResult = True Then
                        fNumber = Convert.ToSingle(CDec(strNumber))
                    End If

                End If
            End If
        End If

        Return fNumber

    End Function

#End Region

#Region "Get Current Backend Value"





#End Region

#Region "Answer Functions"



#End Region


#Region "Functions for limitations"

    ''' <summary>
    ''' One memo entry for PK_LookupAttribute: the four key parts and the looked-up value, all
    ''' stored as text.
    ''' </summary>
    Public Structure LimitationLookups
        Public Group As String
        Public Attr1 As String
        Public Attr2 As String
        Public Attr3 As String
        Public Value As String
    End Structure


    ''' <summary>
    ''' Converts a mixed-number string to a Double. For example, "1 1/2" gives whole part 1,
    ''' numerator 1 and denominator 2, so the result is 1.5. "3/4" has no space, so the whole part
    ''' stays 0 and the result is 0.75.
    ''' </summary>
    Public Shared Function Frac2Num(ByVal Fraction As String) As Double
        Dim i As Integer
        Dim Num As Double
        Dim Den As Double
        Dim Bak As Double
        Fraction = Trim(Fraction)
        i = InStr(Fraction, "/")
        If (i = 0) Then
            ' Without a slash, Val reads only the leading number, so "2.5in" gives 2.5 and text
            ' with no leading number gives 0.
            Bak = CDbl(Val(Fraction))
        Else
            Den = CDbl(Val(Mid(Fraction, i + 1)))
            ' A denominator that Val reads as 0, such as "3/0" or "3/x", raises run-time error 11
            ' instead of returning a value.
            If (Den = 0) Then Error 11 ' Div by zero error
            Fraction = Trim(Left(Fraction, i - 1))
            ' A space before the slash separates the whole part from the numerator; text after a
            ' second space is ignored by Val.
            i = InStr(Fraction, " ")
            If (i = 0) Then
                Num = CDbl(Val(Fraction))
            Else
                Num = CDbl(Val(Mid(Fraction, i + 1)))
                Bak = CDbl(Val(Left(Fraction, i - 1)))
            End If

        End If


        ' Den is still 0 only on the no-slash path, so this division is skipped there and Bak
        ' keeps the plain number.
        If (Den <> 0) Then
            Bak = Bak + (Num / Den)
        End If
        Frac2Num = Bak
    End Function

    ''' <summary>
    ''' Memoized wrapper around oWindow.LookupAttribute. A linear scan of mLookupValues returns the
    ''' stored value when all four keys match exactly; otherwise the window lookup runs and its
    ''' result is appended. The key does not include the window, so the first window to ask for a
    ''' key supplies the answer for every later caller. Attr2 and Attr3 default to "", and VB string
    ''' equality treats Nothing as equal to "".
    ''' </summary>
    Public Shared Function PK_LookupAttribute(ByVal oWindow As WeltaRia.Window, ByVal Group As String, ByVal Attr1 As String, Optional ByVal Attr2 As String = "", Optional ByVal Attr3 As String = "") As String
        Dim i As Integer
        Dim t As String

        If Not mLookupValues Is Nothing Then
            For i = 0 To UBound(mLookupValues)
                If mLookupValues(i).Group = Group AndAlso _
                    mLookupValues(i).Attr1 = Attr1 AndAlso _
                    mLookupValues(i).Attr2 = Attr2 AndAlso _
                    mLookupValues(i).Attr3 = Attr3 Then
                    Return mLookupValues(i).Value
                End If
            Next
        End If


        ' Reached only on a cache miss. Whatever comes back, empty results included, is cached, so
        ' the same key is never passed to the window lookup again.
        t = oWindow.LookupAttribute(Group, Attr1, Attr2, Attr3)

        ' ReDim (0) creates a one-element array. Otherwise ReDim Preserve copies the array into
        ' one a slot longer, so each miss costs a copy proportional to the number of cached keys.
        If mLookupValues Is Nothing Then
            ReDim mLookupValues(0)
        Else
            ReDim Preserve mLookupValues(UBound(mLookupValues) + 1)
        End If

        ' The new entry is written at UBound, which is the slot just added in either branch.
        mLookupValues(UBound(mLookupValues)).Group = Group
        mLookupValues(UBound(mLookupValues)).Attr1 = Attr1
        mLookupValues(UBound(mLookupValues)).Attr2 = Attr2
        mLookupValues(UBound(mLookupValues)).Attr3 = Attr3
        mLookupValues(UBound(mLookupValues)).Value = t


        PK_LookupAttribute = t

    End Function

    ''' <summary>
    ''' Name form of the search: it returns the window and every descendant whose SubUnitName
    ''' contains the text, ignoring case. An empty name matches every window, because IndexOf of ""
    ''' is 0.
    ''' </summary>
    Public Shared Function FindSubUnits(ByVal window As WeltaRia.AWindow, ByVal name As String) As List(Of WeltaRia.AWindow)
        Dim MyPredicate As New SubUnitPredicate(name)
        Return FindSubUnits(window, AddressOf MyPredicate.Match)
    End Function

    ''' <summary>
    ''' Same name-based search run over each window of a list, with the results gathered into one
    ''' list.
    ''' </summary>
    Public Shared Function FindSubUnits(ByVal windows As WeltaRia.WindowList, ByVal name As String) As List(Of WeltaRia.AWindow)
        Dim MyPredicate As New SubUnitPredicate(name)
        Return FindSubUnits(windows, AddressOf MyPredicate.Match)
    End Function

    ''' <summary>
    ''' Every tree in the list shares one result list, so matches keep the list order, and within
    ''' each tree the depth-first order.
    ''' </summary>
    Public Shared Function FindSubUnits(ByVal windows As WeltaRia.WindowList, ByVal predicate As System.Predicate(Of WeltaRia.AWindow)) As List(Of WeltaRia.AWindow)
        Dim sublist As New List(Of WeltaRia.AWindow)
        Dim window As WeltaRia.AWindow
        For Each window In windows
            FindSubUnits(window, predicate, sublist)
        Next
        Return sublist
    End Function

    ''' <summary>
    ''' Single-window form; it returns a new list even when nothing matches.
    ''' </summary>
    Public Shared Function FindSubUnits(ByVal window As WeltaRia.AWindow, ByVal predicate As System.Predicate(Of WeltaRia.AWindow)) As List(Of WeltaRia.AWindow)
        Dim sublist As New List(Of WeltaRia.AWindow)
        FindSubUnits(window, predicate, sublist)
        Return sublist
    End Function

    ''' <summary>
    ''' Pre-order depth-first walk: a window is tested and added before its SubUnits are visited,
    ''' and the starting window itself is included when it matches. For example, root "Frame" with
    ''' children "Sash A" and "sash B" searched for "SASH" gives [Sash A, sash B]. Recursion depth
    ''' equals the depth of the tree.
    ''' </summary>
    Public Shared Sub FindSubUnits(ByVal window As WeltaRia.AWindow, ByVal predicate As System.Predicate(Of WeltaRia.AWindow), ByVal context As List(Of WeltaRia.AWindow))
        If predicate(window) Then
            context.Add(window)
        End If
        For Each child As WeltaRia.AWindow In window.SubUnits
            FindSubUnits(child, predicate, context)
        Next
    End Sub

    'private class to handle the work of the parameterized method
    'this pattern is generatlly called a "currying" pattern
    Private Class SubUnitPredicate
        ''' <summary>
        ''' Search text captured when the predicate is created. Setting Text later changes what the
        ''' same Match delegate tests.
        ''' </summary>
        Private m_sText As String
        Public Property Text() As String
            Get
                Return m_sText
            End Get
            Set(ByVal value As String)
                m_sText = value
            End Set
        End Property

        Public Sub New(ByVal text As String)
            m_sText = text
        End Sub

        ''' <summary>
        ''' Ordinal, case-insensitive substring test, so "Sash" matches "Top SASH Unit".
        ''' </summary>
        Public Function Match(ByVal subUnit As WeltaRia.AWindow) As Boolean
            Return subUnit.SubUnitName.IndexOf(m_sText, StringComparison.OrdinalIgnoreCase) >= 0
        End Function
    End Class

    ''' <summary>
    ''' Returns True when the difference is below 0.0001. Otherwise the function ends without a
    ''' Return, and VB returns the Boolean default, False. For example, 1.00005 against 1.0 gives
    ''' True, and 1.0002 against 1.0 gives False.
    ''' </summary>
    Public Shared Function SinglesAreEqual(ByVal Single1 As Single, ByVal Single2 As Single) As Boolean
        'Check to see if singles are equal within a tolerance of 1mm
        If Math.Abs(Single1 - Single2) < 0.0001 Then
            Return True
        End If
    End Function



#End Region

#Region "DynamicDefaulting Functions"








#End Region

#Region "QATranslate Functions"
#End Region

#Region "Internal Items"


#End Region

#Region "Save Information to SQL Settings for other Servers"




#End Region

#Region "Save Information to SQL Settings for other Servers"



















#End Region


End Class
