' Another version of members of CSSharedFunctions that its built pieces also hold: those are built, these are not (see README).
Partial Public Class CSSharedFunctions

    ''' <summary>
    ''' Icon path assigned to internal answers. IsAnyInternalOptions and the clean-up branches
    ''' compare against this exact string, so changing it changes what counts as internal.
    ''' </summary>
    Public Const MilenixInternalQAIconURL As String = "QA\Milenix\Images\General\InternalIcon.jpg"

    ''' <summary>
    ''' Icon used instead for internal answers that appear in a default-internal list. Non-internal
    ''' answers have both icon constants cleared.
    ''' </summary>
    Public Const MilenixInternalQAIconURL_Default As String = "QA\Milenix\Images\General\DefaultInternalIcon.jpg"

    ''' <summary>
    ''' Tooltip text for internal answers. DynamicDefaulting_SetDynamicDefault treats any answer
    ''' carrying exactly this text as internal.
    ''' </summary>
    Public Const MilenixInternalQAMessage As String = "Selection only available for authorized Milenix Team Members"

    ''' <summary>
    ''' Maps a condition name to its CC_ check for the given window. A Nothing window or a name not
    ''' listed gives False.
    ''' </summary>
    Public Shared Function CustomCondition(ByVal FunctionName As String, ByVal oWindow As WeltaRia.Window) As Boolean
        CustomCondition = False

        If Not oWindow Is Nothing Then

            Select Case FunctionName
                Case "IsPriceCatalogs"
                    Return CC_IsPriceCatalogs(oWindow)

                Case "IsCatalogsBrochures"
                    Return CC_IsCatalogsBrochures(oWindow)

                Case "IsSuppliedByManawa"
                    Return CC_IsSuppliedByManawa(oWindow)

                Case "IsVinylOnlyCustomer"
                    Return CC_IsVinylOnlyCustomer(oWindow)

                Case "IsInternal"
                    Return CC_IsInternal(oWindow)

                Case "IsUserOnTestServer"
                    Return CC_IsUserOnTestServer(oWindow)

                Case "IsUserOnDevServer"
                    Return CC_IsUserOnDevServer(oWindow)

                Case "TurnedOff"
                    Return CC_TurnedOff(oWindow)

                Case "IsProductionTestAccountBOM"
                    Return CC_IsProductionTestAccountBOM(oWindow)

                Case "IsContractorGroupA"
                    Return CC_IsContractorGroupA(oWindow)

                Case "IsContractorGroupB"
                    Return CC_IsContractorGroupB(oWindow)

                Case "IsForgentAuthorized"
                    Return CC_IsForgentAuthorized(oWindow)

                Case "IsOrderProcessingDiscountable"
                    Return CC_IsOrderProcessingDiscountable(oWindow)

                Case "IsCharges"
                    Return CC_IsCharges(oWindow)

                Case "IsOrderChangeCharge"
                    Return CC_IsOrderChangeCharge(oWindow)

                Case "IsRMA"
                    Return CC_IsRMA(oWindow)

                Case "IsInstallAssist"
                    Return CC_IsInstallAssist(oWindow)

                Case "IsInstallAssistSpecialPrice"
                    Return CC_IsInstallAssistSpecialPrice(oWindow)

                Case "IsOnSitePerformanceTesting"
                    Return CC_IsOnSitePerformanceTesting(oWindow)

                Case "IsReship"
                    Return CC_IsReship(oWindow)

                Case "IsAuthComponentBackOrder"
                    Return CC_IsAuthComponentBackOrder(oWindow)

                Case "IsCancellationCharge"
                    Return CC_IsCancellationCharge(oWindow)

                Case "IsDrawingCharge"
                    Return CC_IsDrawingCharge(oWindow)

                Case "IsBaseCharge"
                    Return CC_IsBaseCharge(oWindow)

                Case "IsAdditionalCharge"
                    Return CC_IsAdditionalCharge(oWindow)

                Case "IsSpecialDeliveryForm"
                    Return CC_IsSpecialDeliveryForm(oWindow)

                Case "IsMarketingSalesTools"
                    Return CC_IsMarketingSalesTools(oWindow)
                    
                Case "SpecialJobsitePricing"
                    Return CC_SpecialJobsitePricing(oWindow)

                Case "IsPackageQty5PiecesAvailable"
                    Return CC_IsPackageQty5PiecesAvailable(oWindow)

                Case "IsPackageQty10PiecesAvailable"
                    Return CC_IsPackageQty10PiecesAvailable(oWindow)

                Case "IsPackageQty25PiecesAvailable"
                    Return CC_IsPackageQty25PiecesAvailable(oWindow)

                Case "IsPackageQty50PiecesAvailable"
                    Return CC_IsPackageQty50PiecesAvailable(oWindow)

                Case "IsBoxQty60PiecesAvailable"
                    Return CC_IsBoxQty60PiecesAvailable(oWindow)

                Case "IsPackageQty100PiecesAvailable"
                    Return CC_IsPackageQty100PiecesAvailable(oWindow)

            End Select


        End If
    End Function

    ''' <summary>
    ''' True only for windows in the "Job Site Delivery Requirements / Form" windowset where any of
    ''' nine job-site questions reads "Undecided", with visibility checked. Or does not
    ''' short-circuit, so all nine lookups always run, and each may reassign that question's current
    ''' answer through ValidateCurrentAnswer.
    ''' </summary>
    Public Shared Function CC_IsUndecidedSelected(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing Then
            Select Case oWindow.ParentWindowset.Name
                Case "Job Site Delivery Requirements / Form"
                    If GetQuestionCurrentBackEndValue(oWindow, "Job Site Information", "Unloading Docks Available", True) = "Undecided" _
                     Or GetQuestionCurrentBackEndValue(oWindow, "Job Site Information", "Unloading Equipment Available", True) = "Undecided" _
                     Or GetQuestionCurrentBackEndValue(oWindow, "Job Site Information", "Is Overnight Parking Available at/near Job Site", True) = "Undecided" _
                     Or GetQuestionCurrentBackEndValue(oWindow, "Job Site Information", "Will There Be Any Tolls", True) = "Undecided" _
                     Or GetQuestionCurrentBackEndValue(oWindow, "Job Site Information", "Will There Be Any Ferries", True) = "Undecided" _
                     Or GetQuestionCurrentBackEndValue(oWindow, "Job Site Information", "Are There Any Low Clearances Less Than 13_6", True) = "Undecided" _
                     Or GetQuestionCurrentBackEndValue(oWindow, "Job Site Information", "Is the Route Free of Truck Restricted Roads", True) = "Undecided" _
                     Or GetQuestionCurrentBackEndValue(oWindow, "Job Site Information", "Is the Route Affected By Seasonal Road Limits", True) = "Undecided" _
                     Or GetQuestionCurrentBackEndValue(oWindow, "Job Site Information", "Is the Location Affected by Time Restrictions", True) = "Undecided" Then

                        Return True
                    End If
            End Select
        End If
        Return False
    End Function

    ''' <summary>
    ''' Delegates to IsUserAuthorized_InternalOptions on the window's user, so a manufacturer user
    ''' or one holding the internal-options setting counts as internal. The function's preset False
    ''' covers a Nothing window.
    ''' </summary>
    Public Shared Function CC_IsInternal(ByVal oWindow As WeltaRia.Window) As Boolean
        CC_IsInternal = False

        If Not oWindow Is Nothing AndAlso IsUserAuthorized_InternalOptions(oWindow.UserObject) Then
            Return True
        End If

    End Function

    ''' <summary>
    ''' The window only gates the call; the answer comes from the global Environment setting, so
    ''' every non-null window gives the same result. A missing setting or any value other than
    ''' exactly "Test" gives False.
    ''' </summary>
    Public Shared Function CC_IsUserOnTestServer(ByVal oWindow As WeltaRia.Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim strResult As Boolean = False
            Dim strPKSetting As String = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Environment)
            If strPKSetting IsNot Nothing AndAlso strPKSetting = "Test" Then
                strResult = True
            End If
            Return strResult
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same as the test-server check, but for the exact value "Dev".
    ''' </summary>
    Public Shared Function CC_IsUserOnDevServer(ByVal oWindow As WeltaRia.Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim strResult As Boolean = False
            Dim strPKSetting As String = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Environment)
            If strPKSetting IsNot Nothing AndAlso strPKSetting = "Dev" Then
                strResult = True
            End If
            Return strResult
        End If
        Return False
    End Function

    ''' <summary>
    ''' The condition includes a literal False, so this always returns False, and a rule bound to
    ''' "TurnedOff" never fires.
    ''' </summary>
    Public Shared Function CC_TurnedOff(ByVal oWindow As WeltaRia.Window) As Boolean
        If oWindow IsNot Nothing AndAlso False Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when the window's client is in any grouping whose IntegrationID is exactly "TEST". On
    ''' the Dev server it is always False. CheckPartValues uses this flag to set every part quantity
    ''' to 0.
    ''' </summary>
    Public Shared Function CC_IsProductionTestAccountBOM(ByVal oWindow As WeltaRia.Window) As Boolean

        If oWindow IsNot Nothing AndAlso Not CC_IsUserOnDevServer(oWindow) AndAlso Not oWindow.clientInfo Is Nothing AndAlso Not oWindow.clientInfo.Groupings Is Nothing Then

            For Each clientGroup As TormeVex.ClientGrouping In oWindow.clientInfo.Groupings

                If clientGroup.IntegrationID = "TEST" Then
                    Return True
                End If

            Next

        End If

        Return False

    End Function

    ''' <summary>
    ''' Decided only by an exact match on the parent windowset's name.
    ''' </summary>
    Public Shared Function CC_IsRMA(ByVal oWindow As WeltaRia.Window) As Boolean

        If Not oWindow Is Nothing AndAlso oWindow.ParentWindowset.Name = "Return Materials Authorization" Then
            Return True
        End If

        Return False

    End Function

	''' <summary>
	''' Needs internal status plus a security XML containing "Milenix_ComponentBackOrder" anywhere.
	''' This is a plain substring test, not the value="1" tag test used by
	''' IsUserAuthorized_SecuritySetting.
	''' </summary>
	Public Shared Function CC_IsAuthComponentBackOrder(ByVal oWindow As WeltaRia.Window) As Boolean
		CC_IsAuthComponentBackOrder = False

		If oWindow IsNot Nothing Then

			If CC_IsInternal(oWindow) AndAlso oWindow.LibraryObject IsNot Nothing AndAlso oWindow.LibraryObject.UserObject IsNot Nothing AndAlso oWindow.LibraryObject.UserObject.SecurityXML IsNot Nothing AndAlso oWindow.LibraryObject.UserObject.SecurityXML.Contains("Milenix_ComponentBackOrder") Then
				CC_IsAuthComponentBackOrder = True
			End If
		End If
	End Function

    ''' <summary>
    ''' Returns text for a named string function. A Nothing window or a name not listed gives "".
    ''' </summary>
    Public Shared Function CustomString(ByVal FunctionName As String, ByVal oCommon As VSACommon, ByVal oWindow As WeltaRia.Window) As String

        Select Case FunctionName
            Case "ReturnExportCode"
                If Not oWindow Is Nothing Then
                    Return ExportCode(oCommon)
                End If

            Case "ReturnUserTimeStamp"
                If Not oWindow Is Nothing Then
                    Return UserTimeStamp(oWindow.LibraryObject)
                End If

        End Select
        Return ""
    End Function

    ''' <summary>
    ''' For each window, reads the visible "Part Number" answer and looks up attributes "41" and
    ''' "42", passing "-" for the last two arguments, then joins the two results as "FC|PL". Each
    ''' window overwrites the result, so the returned text comes from the last window; with no
    ''' windows it is "".
    ''' </summary>
    Private Shared Function ExportCode(ByVal Common As AVSACommon) As String

        Dim ts As String = ""
        Dim FC As String = ""
        Dim PL As String = ""
        Dim Retval As String = ""
        Dim strPartNumber As String

        Dim w As AWindow

        For Each w In Common.Windows

            strPartNumber = GetQuestionCurrentBackEndValue(w, w.ParentWindowset.Name, "Part Number", True)
            FC = PK_LookupAttribute(w, "41", strPartNumber, "-", "-")
            PL = PK_LookupAttribute(w, "42", strPartNumber, "-", "-")
            ts = FC & "|" & PL
            Retval = ts

        Next

        Return Retval

    End Function

    ''' <summary>
    ''' Builds "&lt;user&gt; &lt;date-time&gt;" and appends " &lt;text&gt;" when strAddress is
    ''' non-empty after the GetDateTime call. A missing user name gives just the date-time. oLibrary
    ''' must not be Nothing.
    ''' </summary>
    Public Shared Function UserTimeStamp(ByVal oLibrary As AVSALibrary) As String

        Dim strUser As String = ""
        Dim strAddress As String = ""

        If Not oLibrary.UserObject Is Nothing AndAlso Not oLibrary.UserObject.UserName Is Nothing Then
            strUser = oLibrary.UserObject.UserName
        End If

        If strUser <> "" Then
            strUser = strUser & " "
        End If

        UserTimeStamp = strUser & GetDateTime(oLibrary, True, strAddress).ToString

        If strAddress <> "" Then
            UserTimeStamp = UserTimeStamp & " " & strAddress
        End If

    End Function

    ''' <summary>
    ''' Normalises a numeric add-on price answer to currency text with two decimals. "$0.00" and
    ''' non-numeric text are left alone, and the value is written back only when the formatted text
    ''' differs.
    ''' </summary>
    Public Shared Sub ValidateAddonPrice(ByRef oQuestion As Question)
        If oQuestion Is Nothing Then Exit Sub

        Dim strNumber As String = oQuestion.CurrentStringValue
        If strNumber = "$0.00" Then Exit Sub

        If IsNumeric(strNumber) Then

            Dim bResult As Boolean
            Dim d As Decimal
            Dim strName As String = ""

            d = 0
            bResult = True
            Try
                ' The first conversion is a trial inside Try; a failure exits without touching the
                ' question.
                d = strNumber
            Catch
                bResult = False
            End Try

            If bResult = False Then Exit Sub

            d = strNumber
            ' Rounds half away from zero, so 12.345 becomes 12.35 and -2.005 becomes -2.01.
            d = Decimal.Round(d, 2, MidpointRounding.AwayFromZero)

            ' F2 gives "-3.50" for -3.5; Mid from position 2 drops the sign, giving "-$3.50". A
            ' positive 12.35 gives "$12.35".
            strName = d.ToString("F2")
            If d >= 0 Then
                strName = "$" + strName
            Else
                strName = "-$" + Mid(strName, 2)
            End If


            ' Writing only when the text differs avoids re-setting a value that is already
            ' formatted.
            If strName <> strNumber Then
                oQuestion.CurrentStringValue = strName
            End If

        End If

    End Sub

    ''' <summary>
    ''' Derives the order's category fields, branch names, product code, line colour and
    ''' special-information tags from the common's windows, then copies them into ExtraFields as
    ''' name/value pairs. Nothing happens when the common is Nothing or has no windows. Most fields
    ''' come from the first window; only approval status, undecided answers and internal options are
    ''' gathered from every window.
    ''' </summary>
    Public Shared Sub SetCommonProperties(ByVal Common As WeltaRia.VSACommon)

        If Common IsNot Nothing AndAlso Common.Windows.Count > 0 Then

            Dim aList As New List(Of String)

            Dim bNeedsApprovalResult As Boolean = False
            Dim bApprovedResult As Boolean = False
            Dim bNotApprovedResult As Boolean = False
            Dim bUndecidedSelected As Boolean = False

            ' Internal, Dev and Test status all come from the first window. The two server flags
            ' depend only on the global environment setting.
            Dim bIsInternal As Boolean = CC_IsInternal(Common.Windows(0))
            Dim bIsOnDev As Boolean = CC_IsUserOnDevServer(Common.Windows(0))
            Dim bIsOnTest As Boolean = CC_IsUserOnTestServer(Common.Windows(0))

            Dim bHasInternalOptions As Boolean = False

            For Each aWindow As AWindow In Common.Windows
                ' The approval answer is read without a visibility check, so a hidden answer still
                ' counts.
                Dim strApprovalStatus As String = GetQuestionCurrentBackEndValue(aWindow, "Bogus Group", "Milenix Approval Process")
                ' For a window, "Needs Approval" wins over the other states. VB's And binds
                ' tighter than Or, so the next branch fires when the status is "Not Approved", or
                ' when CC_IsNotApprovedLowClearances or CC_IsNotApprovedRoadRestrictions is true
                ' while on Dev or Test.
                If strApprovalStatus = "Needs Approval" Then
                    bNeedsApprovalResult = True
                ElseIf strApprovalStatus = "Not Approved" _
                    Or (CC_IsNotApprovedLowClearances(aWindow) Or CC_IsNotApprovedRoadRestrictions(aWindow)) _
                    And (bIsOnDev Or bIsOnTest) Then
                    bNotApprovedResult = True
                ElseIf strApprovalStatus = "Approved" Then
                    bApprovedResult = True
                End If

                If CC_IsUndecidedSelected(aWindow) Then
                    bUndecidedSelected = True
                End If

                ' Once a window has an internal option, AndAlso skips the scan for the windows
                ' after it. IsAnyInternalOptions itself scans wrapping question groups only for
                ' the first window.
                If Not bHasInternalOptions AndAlso IsAnyInternalOptions(Common, aWindow) Then
                    bHasInternalOptions = True
                End If
            Next

            ' Red when any window is not approved, or when an undecided answer exists for an
            ' internal user on Dev or Test. Otherwise yellow for pending approval or any undecided
            ' answer, and no colour at all when neither holds. Red's ARGB is FFFF0000, so the text
            ' added is "0xffff0000"; yellow gives "0xffffff00".
            If bNotApprovedResult Or (bUndecidedSelected And bIsInternal And (bIsOnDev Or bIsOnTest)) Then
                Common.LineColors.Add("0x" + System.Drawing.Color.Red.ToArgb.ToString("x"))
            ElseIf bNeedsApprovalResult Or bUndecidedSelected Then
                Common.LineColors.Add("0x" + System.Drawing.Color.Yellow.ToArgb.ToString("x"))
            End If

            ' Only one approval tag is added, checked in the order pending, not approved,
            ' approved, even when windows differ.
            If bNeedsApprovalResult Then
                aList.Add("PENDING APPRVL")
            ElseIf bNotApprovedResult Then
                aList.Add("NOT APPRVD")
            ElseIf bApprovedResult Then
                aList.Add("SPC UNIT")
            End If

            Dim strOrderType As String
            Dim strPartNumber As String
            Dim strChargesFor As String
            Dim strUnitName As String
            Dim strValue As String

            ' The order type is the first windowset's name. Part number and unit type come from
            ' the first window with visibility checked.
            strOrderType = Common.WindowSets(0).Name
            strPartNumber = GetQuestionCurrentBackEndValue(Common.Windows(0), Common.Windows(0).ParentWindowset.Name, "Part Number", True)
            strUnitName = GetQuestionCurrentBackEndValue(Common.Windows(0), Common.Windows(0).ParentWindowset.Name, "Unit Type", True)

            ' Declared as String: the Boolean converts to "True" or "False", and CBool turns it
            ' back further down.
            Dim bShowNormalShipping As String = CC_IsReship(Common.Windows(0))
            Dim bIsSuppliedByManawa As Boolean = CC_IsSuppliedByManawa(Common.Windows(0))
            Dim bIsRMA As String = CC_IsRMA(Common.Windows(0))

            Common.Category1 = ""

            'CATEGORY 1
            strChargesFor = GetQuestionCurrentBackEndValue(Common.Windows(0), "Internal Use", "Charges For")

            Dim strOrderEntry As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Order Received", "Order Entry", True)
            ' Category1 prefers the "Charges For" answer when charges apply and it is not "No
            ' Charge Display Units"; otherwise it uses the visible "Order Entry" answer. An RMA
            ' overrides either with the supplying branch name.
            If CC_IsChargesForApplicable(Common.Windows(0)) AndAlso Not strChargesFor Is Nothing AndAlso strChargesFor <> "No Charge Display Units" Then
                Common.Category1 = strChargesFor
            ElseIf strOrderEntry <> "" Then
                Common.Category1 = strOrderEntry
            End If
            If CC_IsRMA(Common.Windows(0)) Then
                If bIsSuppliedByManawa Then
                    Common.Category1 = "Manawa"
                Else
                    Common.Category1 = "Bradedor"
                End If
            End If

            ' The tree name comes from a cached database lookup of the windowset's tree node; see
            ' GetProductTreeName.
            Dim strProductTreeName As String = GetProductTreeName(Common.Windows(0))

            ' Only these two tree names set the manufacturing branch; for any other tree the
            ' existing value is kept.
            If strProductTreeName = "Marketing and Sales Tools" Then
                If bIsSuppliedByManawa Then
                    Common.ManufacturingBranchName = "Manawa"
                Else
                    Common.ManufacturingBranchName = "Bradedor"
                End If
            ElseIf strProductTreeName = "Order Processing" Then
                Common.ManufacturingBranchName = "Not Manufactured"
            End If

            Common.Series = strProductTreeName

            ' Category2 is "Component Part Kit" for marketing tools. For order processing it is
            ' the unit type only on an RMA that has one. For other trees it is the unit type
            ' whenever present. In every remaining case it falls back to the tree name.
            If strProductTreeName = "Marketing and Sales Tools" Then
                Common.Category2 = "Component Part Kit"
            ElseIf strProductTreeName = "Order Processing" Then
                If CBool(bIsRMA) And strUnitName <> "" Then
                    Common.Category2 = strUnitName
                Else
                    Common.Category2 = strProductTreeName
                End If
            Else
                If strUnitName <> "" Then
                    Common.Category2 = strUnitName
                Else
                    Common.Category2 = strProductTreeName
                End If
            End If

            ' The shipping branch is forced to "Not Shipped" unless the tree is marketing tools or
            ' the window is a reship. In those two cases the existing value is kept.
            If strProductTreeName = "Marketing and Sales Tools" Or CBool(bShowNormalShipping) Then
                'Not Used, assigned to this file elsewhere
            Else
                Common.ShippingBranchName = "Not Shipped"
            End If

            'PRODUCT CODE 
            'SPECIAL INFORMATION
            'CATEGORY 4
            'CODE 5
            If Common.Windows.Count > 0 Then

                ' Order-processing forms map the first windowset's name to a short product code,
                ' and an unlisted name leaves ProductCode unchanged. "HIDESHIP" is tagged for
                ' order processing and for every tree other than marketing tools.
                If strProductTreeName = "Order Processing" Then

                    aList.Add("HIDESHIP")
                    Select Case strOrderType
                        Case "Job Site Delivery Requirements / Form"
                            Common.ProductCode = "JSD"
                        Case "Special Delivery Request Form"
                            Common.ProductCode = "EXP"
                        Case "Estimate Form"
                            Common.ProductCode = "EST"
                        Case "Installation Consulting Form"
                            Common.ProductCode = "IA"
                        Case "On-Site Performance Testing Form"
                            Common.ProductCode = "OSPT"
                        Case "Order Received"
                            Common.ProductCode = "OR"

                            strValue = GetQuestionCurrentBackEndValue(Common.Windows(0), Common.Windows(0).ParentWindowset.Name, "Type of Order", True)
                            ' For "Order Received", the visible "Type of Order" answer is added as
                            ' a tag of its own when it is not empty.
                            If strValue <> "" Then
                                'PKT-241 : Need to Visually Separate Reship Items from Standard Items in order - Code 16L common field
                                aList.Add(strValue)
                            End If

                        Case "Order Change Charge"
                            Common.ProductCode = "OCC"
                        Case "Cancellation Charge"
                            Common.ProductCode = "CC"
                        Case "Drawing Charge"
                            Common.ProductCode = "DC"
                        Case "Additional Charge"
                            Common.ProductCode = "AC"
                        Case "Base Charge"
                            Common.ProductCode = "BC"
                    End Select

                ElseIf strProductTreeName = "Marketing and Sales Tools" Then

                    ' Marketing tools use the part number as the product code and always carry
                    ' "Displays" and "MKT". Only the four listed display types skip the "EXPDFLT"
                    ' tag.
                    Common.ProductCode = strPartNumber

                    'SPECIAL INFORMATION
                    aList.Add("Displays")
                    aList.Add("MKT")

                    Select Case strOrderType
                        Case "T-Wall Display Boards", "Tower Post", "Other Displays / Display Parts", "Vinyl Corner Sections"
                        Case Else
                            aList.Add("EXPDFLT")
                    End Select

                Else

                    aList.Add("HIDESHIP")

                End If

                ' Category3 is always the first windowset's name.
                Common.Category3 = Common.WindowSets(0).Name

            End If

            If bHasInternalOptions Then
                aList.Add("INTERNALOPTION")
            End If

            'Check for Duplicate Items in alist and remove them before concatenating
            Dim FinalList As New List(Of String)

            ' Drops empty tags and later duplicates while keeping first-seen order. For example,
            ' "PENDING APPRVL", "HIDESHIP", "", "HIDESHIP" gives "PENDING APPRVL", "HIDESHIP".
            For Each appendItem As String In aList
                If appendItem <> "" Then
                    If FinalList.Contains(appendItem) = False Then
                        FinalList.Add(appendItem)
                    End If
                End If

            Next appendItem

            aList.Clear()
            aList.AddRange(FinalList)


            ' Joins the tags with ";" and no trailing separator, e.g. "PENDING
            ' APPRVL;HIDESHIP;INTERNALOPTION". With no tags, Category4 stays "".
            Common.Category4 = ""
            For Each appstr As String In aList
                If Common.Category4 <> "" Then
                    Common.Category4 += ";"
                End If
                Common.Category4 += appstr

            Next appstr

            ' Each category is written twice, once under its own name and once with a
            ' Description_ExtraFields_ prefix. Category5 and CategoryCode are copied as they
            ' stand, since this method never sets them.
            Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Category1", Common.Category1))
            Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Category2", Common.Category2))
            Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Category3", Common.Category3))
            Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Category4", Common.Category4))
            Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Category5", Common.Category5))


            Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Description_ExtraFields_Category1", Common.Category1))
            Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Description_ExtraFields_Category2", Common.Category2))
            Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Description_ExtraFields_Category3", Common.Category3))
            Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Description_ExtraFields_Category4", Common.Category4))
            Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Description_ExtraFields_Category5", Common.Category5))
            Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Description_ExtraFields_Series", Common.Series))
            Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Description_ExtraFields_ProductCode", Common.ProductCode))
            Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Description_ExtraFields_CategoryCode", Common.CategoryCode))
            Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Description_ExtraFields_ManufacturingBranchName", Common.ManufacturingBranchName))
            Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Description_ExtraFields_ShippingBranchName", Common.ShippingBranchName))
            Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Description_ExtraFields_ShippingVolume", CStr(Common.ShippingVolume)))

            ' Each tag is written again as a SpecialInformation pair and its prefixed twin, so
            ' three tags add six entries here.
            For Each s As String In aList
                Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("SpecialInformation", s))
                Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Description_ExtraFields_SpecialInformation", s))
            Next s

        End If
    End Sub

    ''' <summary>
    ''' True when the window shows an internal choice that a non-internal choice could have
    ''' replaced. Wrapping question groups count only for the common's first window, and only when
    ''' the current answer has the internal icon and at least one other visible answer lacks it. A
    ''' question whose visible answers are all internal does not count. Layout questions,
    ''' dimensions, mulls, sub-units and grille settings follow, and the first hit returns True.
    ''' </summary>
    Private Shared Function IsAnyInternalOptions(ByVal Common As VSACommon, ByVal oWindow As AWindow) As Boolean

        If oWindow.ParentWrapping IsNot Nothing AndAlso oWindow Is Common.Windows(0) Then

            For Each oQG As WeltaRia.QuestionGroup In oWindow.ParentWrapping.QuestionGroups

                For Each oQ As WeltaRia.Question In oQG.Questions

                    If oQ.Visible AndAlso oQ.VisibleAnswerCount > 0 Then

                        If oQ.CurrentAnswer IsNot Nothing AndAlso oQ.CurrentAnswer.Visible AndAlso oQ.CurrentAnswer.InfoLinkIconURL IsNot Nothing AndAlso oQ.CurrentAnswer.InfoLinkIconURL = MilenixInternalQAIconURL Then

                            Dim bIsNotAllInternal As Boolean = False

                            For Each oA As WeltaRia.Answer In oQ.GetVisibleAnswers

                                If oA.InfoLinkIconURL Is Nothing OrElse oA.InfoLinkIconURL <> MilenixInternalQAIconURL Then
                                    bIsNotAllInternal = True
                                    Exit For
                                End If

                            Next

                            If bIsNotAllInternal = True Then
                                Return True
                            End If

                        End If
                    End If

                Next

            Next

        End If

        ' Layout questions and windowset dimensions count as soon as their current visible answer
        ' has the internal icon; the all-internal exception does not apply here.
        If oWindow.ParentWindowset IsNot Nothing Then

            For Each oQ As WeltaRia.Question In oWindow.ParentWindowset.LayoutQuestions

                If oQ.Visible AndAlso oQ.VisibleAnswerCount > 0 Then
                    If oQ.CurrentAnswer IsNot Nothing AndAlso oQ.CurrentAnswer.Visible AndAlso oQ.CurrentAnswer.InfoLinkIconURL IsNot Nothing AndAlso oQ.CurrentAnswer.InfoLinkIconURL = MilenixInternalQAIconURL Then
                        Return True
                    End If
                End If

            Next

            For Each oD As WeltaRia.Dimension In oWindow.ParentWindowset.Dimensions

                If oD.Visible Then
                    If oD.CurrentAnswer IsNot Nothing AndAlso oD.CurrentAnswer.Visible AndAlso oD.CurrentAnswer.InfoLinkIconURL IsNot Nothing AndAlso oD.CurrentAnswer.InfoLinkIconURL = MilenixInternalQAIconURL Then
                        Return True
                    End If
                End If

            Next

        End If

        ' Mulls from all four sides are combined so one loop covers them. A mull option counts
        ' through its HelpImage rather than an info-link icon.
        Dim oTotalMullList As New MullList
        oTotalMullList.AddRange(oWindow.LeftMulls)
        oTotalMullList.AddRange(oWindow.RightMulls)
        oTotalMullList.AddRange(oWindow.TopMulls)
        oTotalMullList.AddRange(oWindow.BottomMulls)

        For Each oMull As WeltaRia.Mull In oTotalMullList

            If oMull.SelectedMullOption IsNot Nothing AndAlso oMull.SelectedMullOption.Visible AndAlso oMull.SelectedMullOption.HelpImage IsNot Nothing AndAlso oMull.SelectedMullOption.HelpImage = MilenixInternalQAIconURL Then
                Return True
            End If

            If oMull.SelectedMullOption IsNot Nothing Then

                ' Mull questions follow the same all-internal exception as the wrapping questions.
                For Each oQ As WeltaRia.ExtensibleMullQuestion In oMull.QuestionsForSelectedOption

                    If oQ.Visible AndAlso oQ.VisibleAnswerCount > 0 Then

                        If oQ.CurrentAnswer IsNot Nothing AndAlso oQ.CurrentAnswer.Visible AndAlso oQ.CurrentAnswer.InfoLinkIconURL IsNot Nothing AndAlso oQ.CurrentAnswer.InfoLinkIconURL = MilenixInternalQAIconURL Then

                            Dim bIsNotAllInternal As Boolean = False

                            For Each oA As WeltaRia.ExtensibleMullAnswer In oQ.GetVisibleAnswers

                                If oA.InfoLinkIconURL Is Nothing OrElse oA.InfoLinkIconURL <> MilenixInternalQAIconURL Then
                                    bIsNotAllInternal = True
                                    Exit For
                                End If

                            Next

                            If bIsNotAllInternal = True Then
                                Return True
                            End If

                        End If
                    End If

                Next

            End If

        Next


        ' FindSubUnits is called with an empty string. Sub-unit questions use the all-internal
        ' exception; sub-unit dimensions do not.
        Dim aunits As List(Of WeltaRia.AWindow) = FindSubUnits(oWindow, "")

        For Each unit As AWindow In aunits

            For Each oQG As WeltaRia.QuestionGroup In unit.QuestionGroups

                For Each oQ As WeltaRia.Question In oQG.Questions
                    If oQ.Visible AndAlso oQ.VisibleAnswerCount > 0 Then

                        If oQ.CurrentAnswer IsNot Nothing AndAlso oQ.CurrentAnswer.Visible AndAlso oQ.CurrentAnswer.InfoLinkIconURL IsNot Nothing AndAlso oQ.CurrentAnswer.InfoLinkIconURL = MilenixInternalQAIconURL Then

                            Dim bIsNotAllInternal As Boolean = False

                            For Each oA As WeltaRia.Answer In oQ.GetVisibleAnswers

                                If oA.InfoLinkIconURL Is Nothing OrElse oA.InfoLinkIconURL <> MilenixInternalQAIconURL Then
                                    bIsNotAllInternal = True
                                    Exit For
                                End If

                            Next

                            If bIsNotAllInternal = True Then
                                Return True
                            End If

                        End If
                    End If

                Next

            Next

            For Each oD As WeltaRia.Dimension In unit.Dimensions

                If oD.Visible Then
                    If oD.CurrentAnswer IsNot Nothing AndAlso oD.CurrentAnswer.Visible AndAlso oD.CurrentAnswer.InfoLinkIconURL IsNot Nothing AndAlso oD.CurrentAnswer.InfoLinkIconURL = MilenixInternalQAIconURL Then
                        Return True
                    End If
                End If

            Next

        Next

        Dim oGrilleApp As AGrilleApp = oWindow.Grilleapp
        Dim oGrillePattern As AGrillePattern = oWindow.Grillepattern
        Dim oGrilleQuestionGroup As GrilleQuestionGroup = oWindow.GrilleQuestionGroup

        ' Grille checks run only when the application, the pattern and the grille question group
        ' all exist. Type and pattern questions are judged by their own icon; grille application
        ' questions by the current answer, with the all-internal exception.
        If Not oGrilleApp Is Nothing AndAlso Not oGrillePattern Is Nothing AndAlso Not oGrilleQuestionGroup Is Nothing Then

            Dim oGrilleTypeQuestion As GrilleQuestion = oGrilleQuestionGroup.GrilleTypeQuestion
            Dim oGrillePatternQuestion As GrilleQuestion

            If Not oGrilleTypeQuestion Is Nothing AndAlso oGrilleTypeQuestion.InfoLinkIconURL IsNot Nothing AndAlso oGrilleTypeQuestion.InfoLinkIconURL = MilenixInternalQAIconURL Then
                Return True
            End If

            oGrillePatternQuestion = oGrilleQuestionGroup.GrillePatternQuestion

            If Not oGrillePatternQuestion Is Nothing AndAlso oGrillePatternQuestion.InfoLinkIconURL IsNot Nothing AndAlso oGrillePatternQuestion.InfoLinkIconURL = MilenixInternalQAIconURL Then
                Return True
            End If

            For Each oQ As WeltaRia.Question In oGrilleApp.Questions
                If oQ.Visible AndAlso oQ.VisibleAnswerCount > 0 Then

                    If oQ.CurrentAnswer IsNot Nothing AndAlso oQ.CurrentAnswer.Visible AndAlso oQ.CurrentAnswer.InfoLinkIconURL IsNot Nothing AndAlso oQ.CurrentAnswer.InfoLinkIconURL = MilenixInternalQAIconURL Then

                        Dim bIsNotAllInternal As Boolean = False

                        For Each oA As WeltaRia.Answer In oQ.GetVisibleAnswers

                            If oA.InfoLinkIconURL Is Nothing OrElse oA.InfoLinkIconURL <> MilenixInternalQAIconURL Then
                                bIsNotAllInternal = True
                                Exit For
                            End If

                        Next

                        If bIsNotAllInternal = True Then
                            Return True
                        End If

                    End If
                End If

            Next

        End If

        Return False

    End Function

    ''' <summary>
    ''' Reads a numeric add-on price from a window question as a Single. Returns 0 when the group or
    ''' question is missing, when bCheckVisibility is set and the question is hidden, or when the
    ''' text is not numeric or fails Decimal conversion. With no As clause on the function, the
    ''' Single comes back as Object.
    ''' </summary>
    Public Shared Function ReturnWindowAddonPrice(ByVal oWindow As WeltaRia.Window, ByVal strQuestionGroup As String, ByVal strQuestion As String, ByVal bCheckVisibility As Boolean)

        Dim fNumber As Single = 0

        Dim oQG As QuestionGroup = oWindow.QuestionGroups.Item(strQuestionGroup)

        If Not oQG Is Nothing Then

            Dim oQ As Question = oQG.Questions.Item(strQuestion)

            If Not oQ Is Nothing AndAlso ((oQ.Visible And bCheckVisibility) Or bCheckVisibility = False) Then
                Dim strNumber As String = oQ.CurrentStringValue

                If IsNumeric(strNumber) Then

                    Dim bResult As Boolean


                    bResult = True
                    Try
                        ' Converts through Decimal first, so text such as "12.50" becomes 12.5. A
                        ' failure leaves fNumber at 0.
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

    ''' <summary>
    ''' Window overload: looks up the group and question by name and defers to the Question
    ''' overload. A missing window or group gives ""; a missing question is passed on as Nothing,
    ''' which also yields "".
    ''' </summary>
    Public Shared Function GetQuestionCurrentBackEndValue(ByVal oW As AWindow, ByVal strQG As String, ByVal strQ As String, Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String
        If Not oW Is Nothing Then
            Dim oQG As QuestionGroup = oW.QuestionGroups.Item(strQG)
            If Not oQG Is Nothing Then
                Dim oQ As Question = oQG.Questions.Item(strQ)
                Return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, strStringValue)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Same lookup against a wrapping's question groups.
    ''' </summary>
    Public Shared Function GetQuestionCurrentBackEndValue(ByVal oWrap As VSAWrapping, ByVal strQG As String, ByVal strQ As String, Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String
        If Not oWrap Is Nothing Then
            Dim oQG As QuestionGroup = oWrap.QuestionGroups.Item(strQG)
            If Not oQG Is Nothing Then
                Dim oQ As Question = oQG.Questions.Item(strQ)
                Return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, strStringValue)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Grille overload: the application must have at least one question, and the question is found
    ''' by name alone.
    ''' </summary>
    Public Shared Function GetQuestionCurrentBackEndValue(ByVal oGrilleApp As AGrilleApp, ByVal strQ As String, Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String
        If Not oGrilleApp Is Nothing AndAlso oGrilleApp.Questions.Count > 0 Then
            Dim oQ As Question = oGrilleApp.Questions.Item(strQ)
            Return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, strStringValue)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns the current answer's backend name after ValidateCurrentAnswer may have replaced a
    ''' hidden or missing answer, so reading a value can change the question. With bCheckVisiblity
    ''' set, a hidden question returns "" but strStringValue still receives the name; e.g. a hidden
    ''' question answered "Oak" returns "" and sets strStringValue to "Oak".
    ''' </summary>
    Public Shared Function GetQuestionCurrentBackEndValue(ByVal oQ As Question, Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String
        If Not oQ Is Nothing Then
            ValidateCurrentAnswer(oQ)
            strStringValue = oQ.CurrentAnswerBackendName
            If bCheckVisiblity Then
                ' clForceVisibile lets common logic expose a hidden question's value to this read.
                If oQ.Visible = True Or oQ.CommonLogicValue = CommonLogicValues.clForceVisibile Then
                    Return strStringValue
                End If
            Else
                Return strStringValue
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Keeps the current answer pointing at a visible one. With no current answer, the first
    ''' visible answer is chosen. Otherwise the answer whose StringValue matches the current string
    ''' is found, and if it is hidden the first visible answer replaces it. With no visible answers
    ''' or no matching answer, nothing changes. oQ must not be Nothing.
    ''' </summary>
    Public Shared Sub ValidateCurrentAnswer(ByVal oQ As Question)
        If oQ.CurrentAnswer Is Nothing Then
            For Each oA As Answer In oQ.Answers
                If oA.Visible Then
                    oQ.CurrentAnswer = oA
                    Exit For
                End If
            Next
        Else

            For Each oA As Answer In oQ.Answers
                If oQ.CurrentStringValue = oA.StringValue Then
                    If Not oA.Visible Then
                        For Each oB As Answer In oQ.Answers
                            If oB.Visible Then
                                oQ.CurrentAnswer = oB
                                Exit For
                            End If
                        Next
                    End If
                    Exit For
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Maps the grille accessory ID to its backend text. Unlisted IDs and a Nothing application
    ''' give "".
    ''' </summary>
    Public Shared Function GetGrilleAppBackEndValue(ByVal oGrilleApp As AGrilleApp) As String
        If Not oGrilleApp Is Nothing Then
            Select Case oGrilleApp.GAI
                Case WeltaRia.GrilleAccessoryIDs.giNone
                    Return "None"
                Case WeltaRia.GrilleAccessoryIDs.giWoodRemovable
                    Return "Wood Removable"
                Case WeltaRia.GrilleAccessoryIDs.giGridsInAirspace
                    Return "Grids In Airspace"
                Case WeltaRia.GrilleAccessoryIDs.giPerformanceDivided
                    Return "Performance Divided Lites"
                Case WeltaRia.GrilleAccessoryIDs.giTrueDivided
                    Return "True Divided Lites"
            End Select
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Window overload; a window without a grille application gives "".
    ''' </summary>
    Public Shared Function GetGrilleAppBackEndValue(ByVal oWindow As WeltaRia.Window) As String
        If Not oWindow Is Nothing AndAlso Not oWindow.Grilleapp Is Nothing Then
            Return GetGrilleAppBackEndValue(oWindow.Grilleapp)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Climbs ParentWindow links. With no type given, it returns the topmost window. With a type,
    ''' it stops at the first ancestor of that type, or at the topmost window if none matches. The
    ''' source window itself is never tested, because the loop moves up before comparing. A window
    ''' with no parent is returned as is, and Nothing returns Nothing.
    ''' </summary>
    Public Shared Function GetParentWindow(ByVal SourceWindow As WeltaRia.AWindow, Optional ByVal ParentSubUnitType As WeltaRia.SubUnitTypes = 0) As WeltaRia.AWindow

        Dim oParent As WeltaRia.AWindow

        oParent = SourceWindow

        If Not oParent Is Nothing Then
            Do While Not oParent.ParentWindow Is Nothing
                oParent = oParent.ParentWindow

                If ParentSubUnitType <> 0 Then
                    If oParent.SubUnitType = ParentSubUnitType Then
                        Exit Do
                    End If
                End If
            Loop

        End If

        Return oParent


    End Function

    ''' <summary>
    ''' Returns the NAME of the tree row whose ID equals the windowset's TreeID, or "" when no row
    ''' is found. Only the first row is read.
    ''' </summary>
    Private Shared Function GetProductTreeName(ByVal oWindow As WeltaRia.Window) As String
        Dim strResult As String = ""
        Dim str_SQL As New System.Text.StringBuilder
        Dim othisTable As DataTable = Nothing
        Dim drTree As DataRow

        ' TreeID is placed directly into the SQL text, and that same text serves as the cache key
        ' in FillAttributeDataset, so each tree ID hits the database only while no table is cached
        ' for it.
        str_SQL.Append("SELECT NAME, PARENT FROM Tree WHERE ID = " & oWindow.ParentWindowset.TreeID)
        FillAttributeDataset(str_SQL.ToString, othisTable, oWindow.LibraryObject)
        If Not othisTable Is Nothing AndAlso othisTable.Rows.Count > 0 Then
            For Each drTree In othisTable.Rows
                strResult = drTree.Item("NAME").ToString
                Exit For
            Next
        End If
        Return strResult
    End Function

    ''' <summary>
    ''' True when the question's answer counts as chosen by someone other than the dynamic default;
    ''' see the final check. A Nothing question or window gives False.
    ''' </summary>
    Public Shared Function DynamicDefaulting_IsAnsweredByValid(ByRef oQ As Question, ByVal SourceWindow As WeltaRia.AWindow) As Boolean
        If Not oQ Is Nothing AndAlso Not SourceWindow Is Nothing Then
            Return DynamicDefaulting_IsAnsweredByValid_FinalCheck(
                        SourceWindow,
                        oQ.AnsweredBy,
                        oQ.CurrentAnswer,
                        oQ.PreferredAnswer)
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Dimension overload of the same test.
    ''' </summary>
    Public Shared Function DynamicDefaulting_IsAnsweredByValid(ByRef oDim As Dimension, ByVal SourceWindow As WeltaRia.AWindow) As Boolean
        If Not oDim Is Nothing AndAlso Not SourceWindow Is Nothing Then
            Return DynamicDefaulting_IsAnsweredByValid_FinalCheck(
                        SourceWindow,
                        oDim.AnsweredBy,
                        oDim.CurrentAnswer,
                        oDim.PreferredAnswer)
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' User-set answers, triggered or not, are always valid. An attribute-set answer is valid only
    ''' when a preferred answer exists and the current backend name differs from it: preferred
    ''' "White" with current "Tan" is valid, current "White" is not. Any other AnsweredBy value
    ''' gives False.
    ''' </summary>
    Private Shared Function DynamicDefaulting_IsAnsweredByValid_FinalCheck(ByVal SourceWindow As WeltaRia.AWindow, oAnswerBy As AnsweredBy, oCurrentAnswer As Answer, strPreferredAnswer As String) As Boolean
        Select Case oAnswerBy
            Case WeltaRia.AnsweredBy.abUserSet, WeltaRia.AnsweredBy.abUserSetButTriggered
                Return True
            Case WeltaRia.AnsweredBy.abByAttribute
                If strPreferredAnswer <> "" AndAlso Not oCurrentAnswer Is Nothing AndAlso oCurrentAnswer.BackendName <> strPreferredAnswer Then
                    Return True
                End If
        End Select
        Return False

    End Function

    ''' <summary>
    ''' Refuses hidden questions, and option lists or checkboxes with fewer than two visible
    ''' answers, since they offer no choice to default. Everything else goes to the final check.
    ''' </summary>
    Public Shared Function DynamicDefaulting_IsDynamicDefaultingAllowed(ByRef oQ As Question, ByVal SourceWindow As WeltaRia.Window, ByVal iVersion As Integer) As Boolean
        If oQ Is Nothing OrElse SourceWindow Is Nothing OrElse oQ.Visible = False OrElse ((oQ.QuestionType = WeltaRia.QuestionTypes.qtOptionList Or oQ.QuestionType = WeltaRia.QuestionTypes.qtCheckBox) And oQ.Answers.VisibleAnswerCount < 2) Then
            Return False
        Else
            Return DynamicDefaulting_IsDynamicDefaultingAllowed_FinalCheck(SourceWindow, oQ.BackendName, oQ.AnsweredBy, oQ.CurrentAnswer, oQ.PreferredAnswer, iVersion)
        End If
    End Function

    ''' <summary>
    ''' Same gate for dimensions, using the visible count of their answer list.
    ''' </summary>
    Public Shared Function DynamicDefaulting_IsDynamicDefaultingAllowed(ByRef oDim As Dimension, ByVal SourceWindow As WeltaRia.Window, ByVal iVersion As Integer) As Boolean
        If oDim Is Nothing OrElse SourceWindow Is Nothing OrElse oDim.Visible = False OrElse ((oDim.QuestionType = WeltaRia.QuestionTypes.qtOptionList Or oDim.QuestionType = WeltaRia.QuestionTypes.qtCheckBox) And oDim.Answers.VisibleAnswerCount < 2) Then
            Return False
        Else
            Return DynamicDefaulting_IsDynamicDefaultingAllowed_FinalCheck(SourceWindow, oDim.BackendName, oDim.AnsweredBy, oDim.CurrentAnswer, oDim.PreferredAnswer, iVersion)
        End If

    End Function

    ''' <summary>
    ''' Allows dynamic defaulting only when the root window belongs to a common and its "Estimate
    ''' Form" group holds a numeric "Dynamic Defaulting Helper 2" of at least iVersion. For example,
    ''' helper "3" allows versions 1 to 3, and iVersion 4 gives False. For attribute-set answers
    ''' with a preferred answer, the "Dynamic Defaulting Helper" stamp must also equal the current
    ''' "&lt;environment&gt;::&lt;PK version&gt;" text.
    ''' </summary>
    Private Shared Function DynamicDefaulting_IsDynamicDefaultingAllowed_FinalCheck(ByVal SourceWindow As WeltaRia.AWindow, strBackendName As String, ByVal oAnswerBy As AnsweredBy, oCurrentAnswer As Answer, ByVal strPreferredAnswer As String, ByVal iVersion As Integer) As Boolean
        Dim iResult As Integer

        Dim oQG As QuestionGroup
        Dim oParent As Window = GetParentWindow(SourceWindow)

        If oParent.ParentCommon Is Nothing Then
            Return False
        End If

        Dim strPKInternalStackVersions As String = ""

        ' The helper values live on the root window's "Estimate Form" group; a window tree without
        ' that group never gets dynamic defaults.
        oQG = oParent.QuestionGroups("Estimate Form")

        If Not oQG Is Nothing Then

            Dim oQ As Question = oQG.Questions("Dynamic Defaulting Helper 2")

            If Not oQ Is Nothing Then

                If oQ.CurrentStringValue <> "" Then
                    strPKInternalStackVersions = oQ.CurrentStringValue
                End If

            End If

        End If

        ' An empty helper value means no version is recorded, so defaulting is refused.
        If strPKInternalStackVersions = "" Then
            Return False
        End If

        iResult = 0

        If IsNumeric(strPKInternalStackVersions) Then
            ' CInt rounds numeric text, so "2.5" gives 2 under banker's rounding.
            iResult = CInt(strPKInternalStackVersions)
        Else
            Return False
        End If


        If iResult < iVersion Then
            Return False

        End If

        If oAnswerBy = WeltaRia.AnsweredBy.abByAttribute Then
            If strPreferredAnswer <> "" Then

                Dim strPrevVersion As String = ""

                Dim strCurrentVersion As String

                If Not oQG Is Nothing Then
                    ' "Dynamic Defaulting Helper" holds the recorded stamp. Without that question
                    ' the stamp is "" and never matches.
                    Dim oQ As Question = oQG.Questions("Dynamic Defaulting Helper")
                    If Not oQ Is Nothing Then
                        strPrevVersion = oQ.CurrentStringValue
                    End If
                End If

                ' A missing environment setting becomes "Unknown", so with PK version 12 the
                ' expected stamp is "Unknown::12"; on Test it would be "Test::12".
                strCurrentVersion = GetMilenixPKSetting(WeltaRia.PKLibrary.CommonConstants.MilenixPKSetting.Environment)
                If strCurrentVersion Is Nothing Then
                    strCurrentVersion = "Unknown"
                End If

                strCurrentVersion = strCurrentVersion + "::" + CStr(SourceWindow.DataAccess.PKVersion)

                ' Any mismatch, including an empty stamp, refuses defaulting.
                If strPrevVersion <> strCurrentVersion Then
                    Return False
                End If

            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' For option lists and checkboxes, sets the question to strDefault, else to its DefaultAnswer,
    ''' else to the first visible answer. Answers with the internal tooltip are skipped whenever the
    ''' question also has visible non-internal answers; if every visible answer is internal, they
    ''' can be chosen. Edit boxes take the text directly, and grille edit boxes take the number
    ''' Frac2Num parses from it. An empty strDefault changes nothing.
    ''' </summary>
    Public Shared Sub DynamicDefaulting_SetDynamicDefault(ByRef oQ As Question, ByVal strDefault As String)
        If Not oQ Is Nothing Then

            ' exit if no default
            If strDefault = "" Then
                Exit Sub
            End If

            Dim bAnswerSet As Boolean = False

            Select Case oQ.QuestionType
                Case WeltaRia.QuestionTypes.qtOptionList, WeltaRia.QuestionTypes.qtCheckBox
                    'loop through answers looking for match
                    Dim bMatchedOnTooltip As Boolean = False
                    Dim bAnyNotInternal As Boolean = False

                    ' Classifies the visible answers: bMatchedOnTooltip is set when any has the
                    ' internal tooltip, bAnyNotInternal when any lacks it.
                    For Each oA As Answer In oQ.GetVisibleAnswers()
                        If oA.Visible = False Then
                            'hidden skip
                        ElseIf (Not oA.InfoLinkToolTipMessage Is Nothing AndAlso oA.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage) Then
                            bMatchedOnTooltip = True
                        Else
                            bAnyNotInternal = True

                        End If
                    Next oA

                    For Each oA As Answer In oQ.Answers
                        If oA.Visible = True Then

                            ' The loop stops at the first visible backend match even when that
                            ' match is internal and skipped. A later answer with the same backend
                            ' name is never tried, and the DefaultAnswer pass runs instead.
                            If oA.BackendName = strDefault Then
                                If bMatchedOnTooltip Then
                                    If bAnyNotInternal Then

                                        If Not oA.InfoLinkToolTipMessage Is Nothing AndAlso oA.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage Then

                                        Else

                                            oQ.CurrentAnswer = oA
                                            bAnswerSet = True

                                        End If

                                    Else
                                        oQ.CurrentAnswer = oA
                                        bAnswerSet = True
                                    End If
                                Else
                                    oQ.CurrentAnswer = oA
                                    bAnswerSet = True
                                End If
                                Exit For
                            End If
                        End If


                    Next

                    ' Example: default "Bronze" is internal while "White" is not. The first pass
                    ' skips Bronze, and if DefaultAnswer is "White" it is chosen here.
                    If bAnswerSet = False Then
                        'try to set default answer
                        If oQ.DefaultAnswer <> "" Then
                            strDefault = oQ.DefaultAnswer

                            For Each oA As Answer In oQ.Answers
                                If oA.Visible = True Then
                                    If oA.BackendName = strDefault Then
                                        If bMatchedOnTooltip Then
                                            If bAnyNotInternal Then

                                                If Not oA.InfoLinkToolTipMessage Is Nothing AndAlso oA.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage Then

                                                Else

                                                    oQ.CurrentAnswer = oA
                                                    bAnswerSet = True

                                                End If
                                            Else
                                                oQ.CurrentAnswer = oA
                                                bAnswerSet = True
                                            End If
                                        Else
                                            oQ.CurrentAnswer = oA
                                            bAnswerSet = True
                                        End If
                                        Exit For
                                    End If
                                End If

                            Next

                        End If
                    End If

                    'last chance just set the first one
                    If bAnswerSet = False Then
                        ' The last resort picks the first visible answer that passes the internal
                        ' filter. If none passes, the current answer is left as it was.
                        For Each oA As Answer In oQ.Answers
                            If oA.Visible = True Then

                                If bMatchedOnTooltip Then
                                    If bAnyNotInternal Then

                                        If Not oA.InfoLinkToolTipMessage Is Nothing AndAlso oA.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage Then

                                        Else

                                            oQ.CurrentAnswer = oA
                                            bAnswerSet = True
                                            Exit For

                                        End If
                                    Else
                                        oQ.CurrentAnswer = oA
                                        bAnswerSet = True
                                        Exit For
                                    End If
                                Else
                                    oQ.CurrentAnswer = oA
                                    bAnswerSet = True
                                    Exit For
                                End If

                            End If


                        Next
                    End If

                Case WeltaRia.QuestionTypes.qtEditBox
                    oQ.CurrentStringValue = strDefault
                    bAnswerSet = True

                Case WeltaRia.QuestionTypes.qtGrilleEditBox

                    ' Frac2Num turns the fraction text into the number a grille edit box stores.
                    oQ.CurrentFloatValue = Frac2Num(strDefault)
                    bAnswerSet = True

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Works in the opposite sense to dynamic defaulting: translation is allowed only when the
    ''' numeric "Translate Helper" value is below iVersion. For example, helper 2 allows version 3
    ''' but not version 2. A missing group or question, or a non-numeric value, gives False.
    ''' </summary>
    Public Shared Function QATranslate_IsTranslateAllowed(ByVal SourceWindow As WeltaRia.AWindow, ByVal iVersion As Integer) As Boolean
        Dim bResult As Boolean = False
        Dim oQG As QuestionGroup
        Dim oParent As Window = GetParentWindow(SourceWindow)

        oQG = oParent.QuestionGroups("Estimate Form")
        If Not oQG Is Nothing Then
            Dim oQ As Question = oQG.Questions("Translate Helper")
            If Not oQ Is Nothing AndAlso oQ.CurrentStringValue <> "" AndAlso IsNumeric(oQ.CurrentStringValue) Then
                Dim iResult As Integer = oQ.CurrentStringValue
                If iResult < iVersion Then
                    bResult = True
                End If
            End If
        End If

        Return bResult
    End Function

    ''' <summary>
    ''' Overload passing an empty default-internal list. Every internal answer then gets the
    ''' standard icon, and none can hide the whole question.
    ''' </summary>
    Public Shared Sub ValidateInternalAnswers(ByVal SourceWindow As WeltaRia.AWindow, ByRef oQuestion As WeltaRia.Question, ByVal InternalAnswersBackendNames As List(Of String))
        ValidateInternalAnswers(SourceWindow, oQuestion, InternalAnswersBackendNames, New List(Of String)())
    End Sub

    ''' <summary>
    ''' Marks and hides internal answers of a window question. Pass one notes whether any visible
    ''' answer is not internal. Pass two tags each internal answer with icon, tooltip and info link.
    ''' For non-internal users, or for Component Back-Order without that right, it hides each
    ''' internal answer except the one held on entry. Non-internal answers lose only decorations
    ''' equal to these constants. Finally, a user-set internal answer is moved to a visible
    ''' non-internal one.
    ''' </summary>
    Public Shared Sub ValidateInternalAnswers(ByVal SourceWindow As WeltaRia.AWindow, ByRef oQuestion As WeltaRia.Question, ByVal InternalAnswersBackendNames As List(Of String), ByVal DefaultInternalAnswersBackendNames As List(Of String))
        If SourceWindow Is Nothing Or oQuestion Is Nothing Or InternalAnswersBackendNames Is Nothing Or DefaultInternalAnswersBackendNames Is Nothing Then
            'somethings wrong bail
            Exit Sub
        End If
        Dim bCurrentIsInternal As Boolean
        Dim bCurrentIsAuthComponentBackOrder As Boolean
        Dim bAnswerIsInternal As Boolean
        Dim bDefaultAnswerIsInternal As Boolean
        Dim bAnyVisibleNotInternal As Boolean
        ' The answer held on entry is remembered so it stays visible and a saved selection is not
        ' dropped.
        Dim oOldAnswer As Answer = oQuestion.CurrentAnswer
        Dim strURL As String
        bCurrentIsInternal = CC_IsInternal(SourceWindow)
        bCurrentIsAuthComponentBackOrder = CC_IsAuthComponentBackOrder(SourceWindow)
        bAnswerIsInternal = False
        bDefaultAnswerIsInternal = False
        bAnyVisibleNotInternal = False
        strURL = GetInfoLinkURL("Internalinfolink.pdf")

        For Each oA As Answer In oQuestion.GetVisibleAnswers()
            If InternalAnswersBackendNames.Contains(oA.BackendName) = False Then
                'pk-678 if the answer is not internal then need to hide internal answers
                bAnyVisibleNotInternal = True
            End If
        Next oA

        For Each oA As Answer In oQuestion.Answers
            If InternalAnswersBackendNames.Contains(oA.BackendName) = True Then
                If DefaultInternalAnswersBackendNames.Contains(oA.BackendName) Then
                    oA.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL_Default
                Else
                    oA.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL
                End If
                oA.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage
                oA.InfoLinkURL = strURL
                ' Component Back-Order needs its own right even for internal users.
                If bCurrentIsInternal = False OrElse (oA.BackendName = "Component Back-Order" And bCurrentIsAuthComponentBackOrder = False) Then
                    'switched to internal user or not authorized component back-order
                    'pk-678 if the answer is not internal then need to hide internal answers
                    If oOldAnswer Is Nothing OrElse oOldAnswer.BackendName <> oA.BackendName Then
                        'hide it only if it is not the answer saved before converting
                        If bAnyVisibleNotInternal OrElse (DefaultInternalAnswersBackendNames.Contains(oA.BackendName) = False) Then
                            oA.Visible = False
                        End If
                    Else
                        ' When the held answer is a default-internal answer and no visible answer
                        ' is non-internal, the whole question is hidden instead, so the held value
                        ' stays but is not offered.
                        If oOldAnswer IsNot Nothing AndAlso oOldAnswer.BackendName = oA.BackendName AndAlso bAnyVisibleNotInternal = False AndAlso DefaultInternalAnswersBackendNames.Contains(oA.BackendName) Then

                            oQuestion.Visible = False

                        End If
                    End If
                    'There needs to be a check for User Triggered Change
                    'Currently if a user triggered change was made to a customer type item and then
                    'changes were made to the customer type.  If the user went into the Internal options
                    'when they were converted to NON internal answers the user selected answer was being
                    'changed to the default answer.
                    Dim oHashtable As Hashtable = SourceWindow.ParentWindowset.PropertyBag
                    If oHashtable IsNot Nothing Then
                        ' The property bag key joins the windowset ID and a fixed suffix, e.g. ID
                        ' 42 gives "42 User Triggered PK205 SyncWindowset". When it holds True, a
                        ' current answer equal to this internal answer is marked
                        ' user-set-but-triggered, and the answer is hidden when a non-internal
                        ' alternative exists. A default-internal answer instead becomes the
                        ' retained answer when the current one is not a default-internal answer.
                        Dim strKey As String = SourceWindow.ParentWindowset.ID.ToString + " User Triggered PK205 SyncWindowset"
                        If oHashtable.Contains(strKey) Then
                            Dim objValue As Object = oHashtable(strKey)
                            Dim bTriggered = CBool(objValue)
                            If bTriggered Then
                                'solution for issue
                                If oQuestion.CurrentAnswer IsNot Nothing AndAlso oQuestion.CurrentAnswer Is oA Then
                                    oQuestion.AnsweredBy = AnsweredBy.abUserSetButTriggered
                                End If
                                If bAnyVisibleNotInternal Then
                                    oA.Visible = False
                                ElseIf DefaultInternalAnswersBackendNames.Contains(oA.BackendName) Then
                                    If oQuestion.CurrentAnswer IsNot Nothing AndAlso DefaultInternalAnswersBackendNames.Contains(oQuestion.CurrentAnswerBackendName) = False Then
                                        oOldAnswer = oA
                                    End If
                                Else
                                    oA.Visible = False

                                End If

                            End If
                        End If

                    End If
                End If
                ' Only an internal answer that is both retained and still visible decorates the
                ' question; an answer from the default list selects the default icon.
                If oOldAnswer IsNot Nothing AndAlso oOldAnswer.BackendName = oA.BackendName AndAlso oA.Visible Then
                    If DefaultInternalAnswersBackendNames.Contains(oA.BackendName) Then
                        bDefaultAnswerIsInternal = True
                    Else
                        bAnswerIsInternal = True
                    End If
                End If
            Else
                ' Only the internal decorations are cleared, so an icon, tooltip or link set on
                ' the answer elsewhere stays.
                If oA.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL Or oA.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL_Default Then
                    oA.InfoLinkIconURL = Nothing
                End If
                If (oA.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage) Then
                    oA.InfoLinkToolTipMessage = Nothing
                End If
                If oA.InfoLinkURL = strURL Then
                    oA.InfoLinkURL = Nothing
                End If
            End If
        Next oA

        'internal options so add internal tooltip
        If bAnswerIsInternal Or bDefaultAnswerIsInternal Then
            If bDefaultAnswerIsInternal Then
                oQuestion.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL_Default
            Else
                oQuestion.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL
            End If
            oQuestion.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage
            oQuestion.InfoLinkURL = strURL
        Else
            If oQuestion.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL Or oQuestion.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL_Default Then
                oQuestion.InfoLinkIconURL = Nothing
            End If
            If oQuestion.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage Then
                oQuestion.InfoLinkToolTipMessage = Nothing
            End If
            If oQuestion.InfoLinkURL = strURL Then
                oQuestion.InfoLinkURL = Nothing
            End If
        End If

        ' Reselection happens only on a visible question whose current answer is missing, hidden,
        ' or internal and set by the user while the window belongs to a common. It switches to the
        ' first visible non-internal answer only when both kinds are visible. Example: visible A
        ' (normal) and B (internal), with B user-set on an order, gives A. An attribute-set B
        ' stays.
        If oQuestion.Visible Then
            If oQuestion.CurrentAnswer Is Nothing OrElse oQuestion.CurrentAnswer.Visible = False OrElse (InternalAnswersBackendNames.Contains(oQuestion.CurrentAnswerBackendName) AndAlso SourceWindow.ParentCommon IsNot Nothing AndAlso (oQuestion.AnsweredBy = AnsweredBy.abUserSetButTriggered Or oQuestion.AnsweredBy = AnsweredBy.abUserSet)) Then
                Dim bIsInternalOption As Boolean = False
                For Each oA As Answer In oQuestion.GetVisibleAnswers()
                    If InternalAnswersBackendNames.Contains(oA.BackendName) Then
                        bIsInternalOption = True
                    End If
                Next
                If bAnyVisibleNotInternal And bIsInternalOption Then
                    For Each oA As Answer In oQuestion.GetVisibleAnswers()
                        If Not InternalAnswersBackendNames.Contains(oA.BackendName) Then
                            oQuestion.CurrentAnswer = oA
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mull overload with an empty default-internal list, with the same effect as the window
    ''' overload.
    ''' </summary>
    Public Shared Sub ValidateInternalAnswers(ByVal SourceMull As WeltaRia.Mull, ByVal SourceWindowGroup As WeltaRia.AWindowGroup, ByRef oQuestion As WeltaRia.ExtensibleMullQuestion, ByVal InternalAnswersBackendNames As List(Of String))
        ValidateInternalAnswers(SourceMull, SourceWindowGroup, oQuestion, InternalAnswersBackendNames, New List(Of String)())
    End Sub

    ''' <summary>
    ''' Mull question version of the same rules. User rights and the property bag come from the
    ''' first window of the group's first windowset.
    ''' </summary>
    Public Shared Sub ValidateInternalAnswers(ByVal SourceMull As WeltaRia.Mull, ByVal SourceWindowGroup As WeltaRia.AWindowGroup, ByRef oQuestion As WeltaRia.ExtensibleMullQuestion, ByVal InternalAnswersBackendNames As List(Of String), ByVal DefaultInternalAnswersBackendNames As List(Of String))
        If SourceMull Is Nothing Or SourceWindowGroup Is Nothing Or oQuestion Is Nothing Or InternalAnswersBackendNames Is Nothing Or DefaultInternalAnswersBackendNames Is Nothing Then
            'somethings wrong bail
            Exit Sub
        End If
        Dim oSourceWindow As WeltaRia.AWindow = Nothing
        ' Without a window in the group, or when the mull has no VisualIndicator, the question is
        ' left unchanged.
        If SourceWindowGroup.WindowSets.Count > 0 AndAlso SourceWindowGroup.WindowSets(0).Windows.Count > 0 Then
            oSourceWindow = SourceWindowGroup.WindowSets(0).Windows(0)
        End If
        If oSourceWindow Is Nothing Then
            Exit Sub
        End If
        If SourceMull.VisualIndicator Is Nothing Then
            Exit Sub
        End If

        Dim bCurrentIsInternal As Boolean
        Dim bCurrentIsAuthComponentBackOrder As Boolean
        Dim bAnswerIsInternal As Boolean
        Dim bDefaultAnswerIsInternal As Boolean
        Dim bAnyVisibleNotInternal As Boolean
        Dim oOldAnswer As ExtensibleMullAnswer = oQuestion.CurrentAnswer
        Dim strURL As String

        bCurrentIsInternal = CC_IsInternal(oSourceWindow)
        bCurrentIsAuthComponentBackOrder = CC_IsAuthComponentBackOrder(oSourceWindow)
        bAnswerIsInternal = False
        bDefaultAnswerIsInternal = False
        bAnyVisibleNotInternal = False
        strURL = GetInfoLinkURL("Internalinfolink.pdf")

        For Each oA As ExtensibleMullAnswer In oQuestion.GetVisibleAnswers
            If InternalAnswersBackendNames.Contains(oA.BackendName) = False Then
                'pk-678 if the answer is not internal then need to hide internal answers
                bAnyVisibleNotInternal = True
            End If
        Next oA

        For Each oA As ExtensibleMullAnswer In oQuestion.Answers
            If InternalAnswersBackendNames.Contains(oA.BackendName) = True Then
                If DefaultInternalAnswersBackendNames.Contains(oA.BackendName) Then
                    oA.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL_Default
                Else
                    oA.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL
                End If
                oA.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage
                oA.InfoLinkURL = strURL
                ' The hiding rules here match the window version, applied to mull answers.
                If bCurrentIsInternal = False OrElse (oA.BackendName = "Component Back-Order" And bCurrentIsAuthComponentBackOrder = False) Then
                    'switched to internal user or not authorized component back-order
                    'pk-678 if the answer is not internal then need to hide internal answers
                    If oOldAnswer Is Nothing OrElse oOldAnswer.BackendName <> oA.BackendName Then
                        'hide it only if it is not the answer saved before converting
                        If bAnyVisibleNotInternal OrElse (DefaultInternalAnswersBackendNames.Contains(oA.BackendName) = False) Then
                            oA.Visible = False
                        End If
                    Else
                        If oOldAnswer IsNot Nothing AndAlso oOldAnswer.BackendName = oA.BackendName AndAlso bAnyVisibleNotInternal = False AndAlso DefaultInternalAnswersBackendNames.Contains(oA.BackendName) Then

                            oQuestion.Visible = False

                        End If
                    End If
                    'There needs to be a check for User Triggered Change
                    'Currently if a user triggered change was made to a customer type item and then
                    'changes were made to the customer type.  If the user went into the Internal options
                    'when they were converted to NON internal answers the user selected answer was being
                    'changed to the default answer.
                    Dim oHashtable As Hashtable = oSourceWindow.ParentWindowset.PropertyBag
                    If oHashtable IsNot Nothing Then
                        Dim strKey As String = oSourceWindow.ParentWindowset.ID.ToString + " User Triggered PK205 SyncWindowset"
                        If oHashtable.Contains(strKey) Then
                            Dim objValue As Object = oHashtable(strKey)
                            Dim bTriggered = CBool(objValue)
                            If bTriggered Then
                                'solution for issue
                                If oQuestion.CurrentAnswer IsNot Nothing AndAlso oQuestion.CurrentAnswer Is oA Then
                                    oQuestion.AnsweredBy = AnsweredBy.abUserSetButTriggered
                                End If
                                If bAnyVisibleNotInternal Then
                                    oA.Visible = False
                                ElseIf DefaultInternalAnswersBackendNames.Contains(oA.BackendName) Then
                                    If oQuestion.CurrentAnswer IsNot Nothing AndAlso DefaultInternalAnswersBackendNames.Contains(oQuestion.CurrentAnswerBackendName) = False Then
                                        oOldAnswer = oA
                                    End If
                                Else
                                    oA.Visible = False

                                End If

                            End If
                        End If

                    End If
                End If
                If oOldAnswer IsNot Nothing AndAlso oOldAnswer.BackendName = oA.BackendName AndAlso oA.Visible Then
                    If DefaultInternalAnswersBackendNames.Contains(oA.BackendName) Then
                        bDefaultAnswerIsInternal = True
                    Else
                        bAnswerIsInternal = True
                    End If
                End If
            Else
                If oA.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL Or oA.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL_Default Then
                    oA.InfoLinkIconURL = Nothing
                End If
                If oA.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage Then
                    oA.InfoLinkToolTipMessage = Nothing
                End If
                If oA.InfoLinkURL = strURL Then
                    oA.InfoLinkURL = Nothing
                End If
            End If
        Next oA

        'internal options so add internal tooltip
        If bAnswerIsInternal Or bDefaultAnswerIsInternal Then
            If bDefaultAnswerIsInternal Then
                oQuestion.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL_Default
            Else
                oQuestion.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL
            End If
            oQuestion.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage
            oQuestion.InfoLinkURL = strURL
        Else
            If oQuestion.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL Or oQuestion.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL_Default Then
                oQuestion.InfoLinkIconURL = Nothing
            End If
            If oQuestion.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage Then
                oQuestion.InfoLinkToolTipMessage = Nothing
            End If
            If oQuestion.InfoLinkURL = strURL Then
                oQuestion.InfoLinkURL = Nothing
            End If
        End If

        If oQuestion.Visible Then
            If oQuestion.CurrentAnswer Is Nothing OrElse oQuestion.CurrentAnswer.Visible = False OrElse (InternalAnswersBackendNames.Contains(oQuestion.CurrentAnswerBackendName) AndAlso oSourceWindow.ParentCommon IsNot Nothing AndAlso (oQuestion.AnsweredBy = AnsweredBy.abUserSetButTriggered Or oQuestion.AnsweredBy = AnsweredBy.abUserSet)) Then
                Dim bIsInternalOption As Boolean = False
                For Each oA As ExtensibleMullAnswer In oQuestion.GetVisibleAnswers()
                    If InternalAnswersBackendNames.Contains(oA.BackendName) Then
                        bIsInternalOption = True
                    End If
                Next
                If bAnyVisibleNotInternal And bIsInternalOption Then
                    For Each oA As ExtensibleMullAnswer In oQuestion.GetVisibleAnswers
                        If Not InternalAnswersBackendNames.Contains(oA.BackendName) Then
                            oQuestion.CurrentAnswer = oA
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Dimension version: one icon only, no default-answer list and no Component Back-Order check.
    ''' Internal answers other than the held one are hidden only when a visible non-internal answer
    ''' exists, so the dimension is never hidden as a whole. The closing reselection runs only when
    ''' bEnforceAnsweredBy is True.
    ''' </summary>
    Public Shared Sub ValidateInternalAnswers(ByVal SourceWindow As WeltaRia.AWindow, ByRef oDimension As WeltaRia.Dimension, ByVal InternalAnswersBackendNames As List(Of String), ByVal bEnforceAnsweredBy As Boolean)
        If SourceWindow Is Nothing Or oDimension Is Nothing Or InternalAnswersBackendNames Is Nothing Then
            'somethings wrong bail
            Exit Sub
        End If
        Dim bCurrentIsInternal As Boolean
        Dim bAnswerIsInternal As Boolean
        Dim bAnyVisibleNotInternal As Boolean
        Dim oOldAnswer As Answer = oDimension.CurrentAnswer
        Dim strURL As String
        bCurrentIsInternal = CC_IsInternal(SourceWindow)
        bAnswerIsInternal = False
        bAnyVisibleNotInternal = False
        strURL = GetInfoLinkURL("Internalinfolink.pdf")

        For Each oA As Answer In oDimension.Answers.GetVisibleAnswers()
            If InternalAnswersBackendNames.Contains(oA.BackendName) = False Then
                'pk-678 if the answer is not internal then need to hide internal answers
                bAnyVisibleNotInternal = True
            End If
        Next oA

        For Each oA As Answer In oDimension.Answers
            If InternalAnswersBackendNames.Contains(oA.BackendName) = True Then
                oA.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL
                oA.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage
                oA.InfoLinkURL = strURL
                If bCurrentIsInternal = False Then
                    'switched to internal user
                    'pk-678 if the answer is not internal then need to hide internal answers
                    If oOldAnswer Is Nothing OrElse oOldAnswer.BackendName <> oA.BackendName Then
                        'hide it only if it is not the answer saved before converting
                        If bAnyVisibleNotInternal Then
                            oA.Visible = False
                        End If
                    End If
                    'There needs to be a check for User Triggered Change
                    'Currently if a user triggered change was made to a customer type item and then
                    'changes were made to the customer type.  If the user went into the Internal options
                    'when they were converted to NON internal answers the user selected answer was being
                    'changed to the default answer.
                    Dim oHashtable As Hashtable = SourceWindow.ParentWindowset.PropertyBag
                    If oHashtable IsNot Nothing Then
                        Dim strKey As String = SourceWindow.ParentWindowset.ID.ToString + " User Triggered PK205 SyncWindowset"
                        If oHashtable.Contains(strKey) Then
                            Dim objValue As Object = oHashtable(strKey)
                            Dim bTriggered = CBool(objValue)
                            If bTriggered Then
                                'solution for issue
                                If oDimension.CurrentAnswer IsNot Nothing AndAlso oDimension.CurrentAnswer Is oA Then
                                    oDimension.AnsweredBy = AnsweredBy.abUserSetButTriggered
                                End If
                                ' Under a triggered sync, the held internal answer is also hidden
                                ' when an alternative exists.
                                If bAnyVisibleNotInternal Then
                                    oA.Visible = False
                                End If

                            End If
                        End If

                    End If
                End If
                If oOldAnswer IsNot Nothing AndAlso oOldAnswer.BackendName = oA.BackendName AndAlso oA.Visible Then
                    bAnswerIsInternal = True
                End If
            Else
                If oA.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL Then
                    oA.InfoLinkIconURL = Nothing
                End If
                If oA.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage Then
                    oA.InfoLinkToolTipMessage = Nothing
                End If
                If oA.InfoLinkURL = strURL Then
                    oA.InfoLinkURL = Nothing
                End If
            End If
        Next oA

        'internal options so add internal tooltip
        If bAnswerIsInternal Then
            oDimension.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL
            oDimension.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage
            oDimension.InfoLinkURL = strURL
        Else
            If oDimension.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL Then
                oDimension.InfoLinkIconURL = Nothing
            End If
            If oDimension.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage Then
                oDimension.InfoLinkToolTipMessage = Nothing
            End If
            If oDimension.InfoLinkURL = strURL Then
                oDimension.InfoLinkURL = Nothing
            End If
        End If

        If bEnforceAnsweredBy AndAlso oDimension.Visible Then
            If oDimension.CurrentAnswer Is Nothing OrElse oDimension.CurrentAnswer.Visible = False OrElse (InternalAnswersBackendNames.Contains(oDimension.CurrentAnswerBackendName) AndAlso SourceWindow.ParentCommon IsNot Nothing AndAlso (oDimension.AnsweredBy = AnsweredBy.abUserSetButTriggered Or oDimension.AnsweredBy = AnsweredBy.abUserSet)) Then
                Dim bIsInternalOption As Boolean = False
                For Each oA As Answer In oDimension.Answers.GetVisibleAnswers()
                    If InternalAnswersBackendNames.Contains(oA.BackendName) Then
                        bIsInternalOption = True
                    End If
                Next
                If bAnyVisibleNotInternal And bIsInternalOption Then
                    For Each oA As Answer In oDimension.Answers.GetVisibleAnswers
                        If Not InternalAnswersBackendNames.Contains(oA.BackendName) Then
                            oDimension.CurrentAnswer = oA
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Windowset version that reads rights from the windowset's user. The Component Back-Order
    ''' right is fixed at False, so that answer always counts as not authorised here. There is no
    ''' triggered-sync handling and no reselection. oQuestion must have a current answer.
    ''' </summary>
    Public Shared Sub ValidateInternalAnswersWS(ByVal oWindowSet As WeltaRia.Windowset, ByRef oQuestion As WeltaRia.Question, ByVal InternalAnswersBackendNames As List(Of String), ByVal DefaultInternalAnswersBackendNames As List(Of String))
        Dim bCurrentIsInternal As Boolean = IsUserAuthorized_InternalOptions(oWindowSet.UserObject)
        Dim bCurrentIsAuthComponentBackOrder As Boolean = False
        Dim bAnswerIsInternal As Boolean = False
        Dim bDefaultAnswerIsInternal As Boolean = False
        Dim oOldAnswer As Answer = oQuestion.CurrentAnswer
        Dim bAnyVisibleNotInternal As Boolean = False
        Dim strURL As String = GetInfoLinkURL("Internalinfolink.pdf")

        For Each oA As Answer In oQuestion.GetVisibleAnswers()
            If InternalAnswersBackendNames.Contains(oA.BackendName) = False Then
                'pk-678 if the answer is not internal then need to hide internal answers
                bAnyVisibleNotInternal = True
            End If
        Next oA

        ' The held answer is made visible before tagging, so it can decorate the question in the
        ' loop below.
        If oQuestion.CurrentAnswer.Visible = False Then
            oQuestion.CurrentAnswer.Visible = True
        End If

        For Each oA As Answer In oQuestion.Answers
            If InternalAnswersBackendNames.Contains(oA.BackendName) = True Then
                If DefaultInternalAnswersBackendNames.Contains(oA.BackendName) Then
                    oA.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL_Default
                Else
                    oA.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL
                End If
                oA.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage
                oA.InfoLinkURL = strURL
                If bCurrentIsInternal = False OrElse (oA.BackendName = "Component Back-Order" And bCurrentIsAuthComponentBackOrder = False) Then
                    'switched to internal user or not authorized component back-order

                    'pk-678 if the answer is not internal then need to hide internal answers
                    If oOldAnswer Is Nothing OrElse oOldAnswer.BackendName <> oA.BackendName Then
                        'hide it only if it is not the answer saved before converting
                        If bAnyVisibleNotInternal OrElse (DefaultInternalAnswersBackendNames.Contains(oA.BackendName) = False) Then
                            oA.Visible = False
                        End If
                    Else
                        If oOldAnswer IsNot Nothing AndAlso oOldAnswer.BackendName = oA.BackendName AndAlso bAnyVisibleNotInternal = False AndAlso DefaultInternalAnswersBackendNames.Contains(oA.BackendName) Then

                            oQuestion.Visible = False

                        End If
                    End If

                End If
                If oOldAnswer IsNot Nothing AndAlso oOldAnswer.BackendName = oA.BackendName AndAlso oA.Visible Then
                    If DefaultInternalAnswersBackendNames.Contains(oA.BackendName) Then
                        bDefaultAnswerIsInternal = True
                    Else
                        bAnswerIsInternal = True
                    End If
                End If
            Else
                If oA.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL Or oA.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL_Default Then
                    oA.InfoLinkIconURL = Nothing
                End If
                If oA.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage Then
                    oA.InfoLinkToolTipMessage = Nothing
                End If
                If oA.InfoLinkURL = strURL Then
                    oA.InfoLinkURL = Nothing
                End If
            End If
        Next oA

        'internal options so add internal tooltip
        If bAnswerIsInternal Or bDefaultAnswerIsInternal Then
            If bDefaultAnswerIsInternal Then
                oQuestion.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL_Default
            Else
                oQuestion.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL
            End If
            oQuestion.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage
            oQuestion.InfoLinkURL = strURL
        Else
            If oQuestion.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL Or oQuestion.InfoLinkIconURL = CSSharedFunctions.MilenixInternalQAIconURL_Default Then
                oQuestion.InfoLinkIconURL = Nothing
            End If
            If oQuestion.InfoLinkToolTipMessage = CSSharedFunctions.MilenixInternalQAMessage Then
                oQuestion.InfoLinkToolTipMessage = Nothing
            End If
            If oQuestion.InfoLinkURL = strURL Then
                oQuestion.InfoLinkURL = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills oDT from the library property bag when a DataTable is stored under the SQL text.
    ''' Otherwise it runs the query, takes the first table and stores it under that text. When the
    ''' query returns no table, oDT keeps its incoming value, and that value is what gets stored. A
    ''' stored Nothing counts as a miss, so the query runs again next time.
    ''' </summary>
    Private Shared Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable, ByVal oLibrary As WeltaRia.VSALibrary)
        Dim bTryDB As Boolean = True

        Dim oObject = GetDataSet(strSQL, oLibrary)
        If Not IsNothing(oObject) Then
            Try
                oDT = DirectCast(oObject, System.Data.DataTable)
                ' If the cached object is not a DataTable, the cast throws, bTryDB stays True, and
                ' the database is queried instead.
                bTryDB = False
            Catch ex As Exception
                ' may need to do further checking here
            End Try
        End If

        If bTryDB Then
            Dim oData As New WeltaRia.PKDataAccess(oLibrary)

            ' PKDataAccess runs the SQL for the library; only the first returned table is used.
            Dim oDS As DataSet = oData.ExecuteQuery(strSQL)

            If Not oDS Is Nothing AndAlso oDS.Tables.Count > 0 Then
                oDT = oDS.Tables(0)
            End If
            AddToPropertyBag(oLibrary.PropertyBag, strSQL, oDT)
        End If
    End Sub

    ''' <summary>
    ''' Only looks in the cache. The result is whatever FillAttributeDataset stored under this SQL
    ''' text, or Nothing.
    ''' </summary>
    Private Shared Function GetDataSet(ByVal Model As String, ByVal oLibrary As WeltaRia.AVSALibrary) As Object
        Dim oResult As Object

        Dim aParams(1) As Object
        aParams(0) = oLibrary.PropertyBag
        aParams(1) = Model
        oResult = FindProperty(oLibrary.PropertyBag, Model)
        Return oResult
    End Function

    ''' <summary>
    ''' Joins the GeneralCommon setting and the file name, adding "/" unless the name already starts
    ''' with one. A base B with "Internalinfolink.pdf" gives "B/Internalinfolink.pdf". Returns
    ''' Nothing when the setting is missing.
    ''' </summary>
    Public Shared Function GetInfoLinkURL(ByVal strFullFileName As String) As String
        Dim strServerURL As String
        strServerURL = GetMilenixPKSetting(WeltaRia.PKLibrary.CommonConstants.MilenixPKSetting.GeneralCommon)
        If Not strServerURL Is Nothing Then
            If Not strFullFileName.StartsWith("/") Then
                strServerURL = strServerURL + "/"
            End If
            Return strServerURL + strFullFileName
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Connection settings for one web API. Fields start empty, but the getters below may overwrite
    ''' them with Nothing when a setting is missing, which is why callers test with
    ''' String.IsNullOrEmpty.
    ''' </summary>
    Public Class CustomWebAPISettings
        Public URL As String
        Public TokenURL As String
        Public GrantType As String
        Public SystemKey As String
        Public UserID As String
        Public Password As String
        Public Environment As String
        Public Sub New()
            URL = String.Empty
            TokenURL = String.Empty
            GrantType = String.Empty
            SystemKey = String.Empty
            UserID = String.Empty
            Password = String.Empty
            Environment = String.Empty
        End Sub
    End Class

    ''' <summary>
    ''' Reads settings slot 1; the next three getters read slots 2, 3 and 4 in the same field order.
    ''' </summary>
    Public Shared Function GetMilenixSettings_API_FENMEROWebCP() As CustomWebAPISettings
        Dim oSettings As New CustomWebAPISettings
        oSettings.URL = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIURL1)
        oSettings.TokenURL = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPITokenURL1)
        oSettings.GrantType = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIGrantType1)
        oSettings.SystemKey = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPISystemKey1)
        oSettings.UserID = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIUserID1)
        oSettings.Password = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIPassword1)
        oSettings.Environment = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIEnvironment1)
        Return oSettings
    End Function

    Public Shared Function GetMilenixSettings_API_FENMEROWebCP_Custom() As CustomWebAPISettings
        Dim oSettings As New CustomWebAPISettings
        oSettings.URL = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIURL2)
        oSettings.TokenURL = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPITokenURL2)
        oSettings.GrantType = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIGrantType2)
        oSettings.SystemKey = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPISystemKey2)
        oSettings.UserID = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIUserID2)
        oSettings.Password = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIPassword2)
        oSettings.Environment = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIEnvironment2)
        Return oSettings
    End Function

    Public Shared Function GetMilenixSettings_API_MilenixWCFService() As CustomWebAPISettings
        Dim oSettings As New CustomWebAPISettings
        oSettings.URL = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIURL3)
        oSettings.TokenURL = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPITokenURL3)
        oSettings.GrantType = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIGrantType3)
        oSettings.SystemKey = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPISystemKey3)
        oSettings.UserID = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIUserID3)
        oSettings.Password = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIPassword3)
        oSettings.Environment = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIEnvironment3)
        Return oSettings
    End Function

    Public Shared Function GetMilenixSettings_API_MilenixReportsWCF() As CustomWebAPISettings
        Dim oSettings As New CustomWebAPISettings
        oSettings.URL = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIURL4)
        oSettings.TokenURL = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPITokenURL4)
        oSettings.GrantType = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIGrantType4)
        oSettings.SystemKey = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPISystemKey4)
        oSettings.UserID = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIUserID4)
        oSettings.Password = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIPassword4)
        oSettings.Environment = GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CustomWebAPIEnvironment4)
        Return oSettings
    End Function

    ''' <summary>
    ''' Returns an OAuth bearer token for the settings' token URL. With fromCache, it first uses the
    ''' token stored under "OAuthTokenCache_" plus the token URL. Otherwise, or when nothing is
    ''' stored, it posts a form and reads the first "access_token" in the JSON reply. A non-empty
    ''' token is always stored, replacing the old one. An empty TokenURL or any request failure
    ''' returns Nothing.
    ''' </summary>
    Private Shared Function API_Base_GetCustomWebAPIOAuthToken(oLibrary As WeltaRia.AVSALibrary, oCustomWebAPISettings As CustomWebAPISettings, fromCache As Boolean) As String
        Dim strOAuthToken As String = Nothing
        If String.IsNullOrEmpty(oCustomWebAPISettings.TokenURL) Then
            Return Nothing
        End If
        If fromCache Then
            strOAuthToken = FindProperty(oLibrary.PropertyBag, "OAuthTokenCache_" + oCustomWebAPISettings.TokenURL)
        End If
        If String.IsNullOrEmpty(strOAuthToken) Then
            Dim strPostData As String = ""

            ' The body starts with "&", e.g. "&username=u&password=p&grant_type=password". User
            ' name and password are escaped; grant type and system key are sent as they are.
            If Not String.IsNullOrEmpty(oCustomWebAPISettings.UserID) Then
                strPostData += "&username=" + Uri.EscapeDataString(oCustomWebAPISettings.UserID)
            End If
            If Not String.IsNullOrEmpty(oCustomWebAPISettings.Password) Then
                strPostData += "&password=" + Uri.EscapeDataString(oCustomWebAPISettings.Password)
            End If
            If Not String.IsNullOrEmpty(oCustomWebAPISettings.GrantType) Then
                strPostData += "&grant_type=" + oCustomWebAPISettings.GrantType
            End If
            If Not String.IsNullOrEmpty(oCustomWebAPISettings.SystemKey) Then
                strPostData += "&system_key=" + oCustomWebAPISettings.SystemKey
            End If

            Dim byteArray As Byte() = Encoding.UTF8.GetBytes(strPostData)
            Dim TokenRequest As WebRequest = WebRequest.Create(oCustomWebAPISettings.TokenURL)
            TokenRequest.Method = "POST"
            TokenRequest.ContentLength = byteArray.Length
            TokenRequest.ContentType = "application/x-www-form-urlencoded"
            Try
                ' Writing the body opens the connection; any failure here returns Nothing without
                ' reading a response.
                Using requestStream As Stream = TokenRequest.GetRequestStream()
                    requestStream.Write(byteArray, 0, byteArray.Length)
                End Using
            Catch ex As Exception
                Return Nothing
            End Try
            Dim response As WebResponse = Nothing
            Try ' Get the response.
                response = TokenRequest.GetResponse()
                Using responseStream = response.GetResponseStream()
                    ' Open the stream using a StreamReader for easy access.
                    Dim reader As New StreamReader(responseStream)
                    ' Read the content.
                    Dim responseFromServer As String = reader.ReadToEnd()
                    ' The token is the first access_token key found anywhere in the JSON. A
                    ' non-string value leaves the token Nothing.
                    Dim strValue As String = TryCast(JSON_GetFirstValueByKey("access_token", responseFromServer), String)
                    If strValue IsNot Nothing Then strOAuthToken = strValue
                End Using
            Catch ex As Exception
                Return Nothing
            Finally
                If response IsNot Nothing Then response.Close()
            End Try
        End If
        If Not String.IsNullOrEmpty(strOAuthToken) Then
            AddToPropertyBag(oLibrary.PropertyBag, "OAuthTokenCache_" + oCustomWebAPISettings.TokenURL, strOAuthToken)
        End If
        Return strOAuthToken
    End Function

    ''' <summary>
    ''' Sends a JSON web API request with a bearer token and returns the response text, caching it
    ''' in the library property bag. The cache key joins URL, endpoint, method and body, so a GET of
    ''' "/quotes/7/lines" with an empty body gives "&lt;URL&gt;/quotes/7/lines:GET:". With fromCache
    ''' False the cache is not read, but the fresh reply is still stored. An empty URL or any
    ''' request failure returns Nothing.
    ''' </summary>
    Private Shared Function API_Base_MakeOAuthWebAPICall(oLibrary As WeltaRia.AVSALibrary, oCustomWebAPISettings As CustomWebAPISettings, requestMethod As String, endpointSpecification As String, inputData As String, fromCache As Boolean) As String
        If String.IsNullOrEmpty(oCustomWebAPISettings.URL) Then
            Return Nothing
        End If
        Dim strResult As String
        Dim bytesToWrite As Byte() = Encoding.UTF8.GetBytes(inputData)
        Dim newStream As Stream = Nothing
        Dim reader As StreamReader
        Dim request As HttpWebRequest
        Dim response As HttpWebResponse = Nothing
        Dim strResponse As String = Nothing
        Dim strCacheKey = oCustomWebAPISettings.URL + endpointSpecification + ":" + requestMethod + ":" + inputData
        If fromCache Then
            strResult = FindProperty(oLibrary.PropertyBag, strCacheKey)
            If strResult IsNot Nothing AndAlso strResult <> "" Then
                Return strResult
            End If
        End If

        ' The token comes from the cache first; a token the server rejects is replaced by the
        ' retry below.
        Dim token As String = API_Base_GetCustomWebAPIOAuthToken(oLibrary, oCustomWebAPISettings, True)

        ' The endpoint text is appended to the base URL as given, so one of the two must supply
        ' the "/" between them.
        Dim controllerUri As New System.Uri(oCustomWebAPISettings.URL + endpointSpecification)
        request = WebRequest.Create(controllerUri)

        If Not String.IsNullOrEmpty(token) Then
            request.Headers("Authorization") = "Bearer " + token
        End If

        request.Accept = "application/json"
        request.Method = requestMethod

        ' Only POST and PUT carry the body; GET sends none.
        If requestMethod = "POST" Or requestMethod = "PUT" Then
            Try

                request.ContentType = "application/json"
                request.ContentLength = bytesToWrite.Length
                newStream = CType(request.GetRequestStream(), Stream)
                newStream.Write(bytesToWrite, 0, bytesToWrite.Length)
            Catch ex As Exception
                Return Nothing
            Finally
                If newStream IsNot Nothing Then newStream.Close()
            End Try
        End If
        Try
            response = CType(request.GetResponse(), HttpWebResponse)
            ' The whole body is read as text; no JSON check happens here.
            reader = New StreamReader(response.GetResponseStream())
            strResponse = reader.ReadToEnd()
        Catch ex As Exception
            Return Nothing
        Finally
            If response IsNot Nothing Then response.Close()
        End Try
        ' A reply containing this denial text triggers exactly one retry with a fresh token. The
        ' request is rebuilt because a used HttpWebRequest cannot be sent again.
        If strResponse.Contains("Authorization has been denied for this request.") Then
            token = API_Base_GetCustomWebAPIOAuthToken(oLibrary, oCustomWebAPISettings, False)
            request = WebRequest.Create(controllerUri)
            If Not String.IsNullOrEmpty(token) Then
                request.Headers("Authorization") = "Bearer " + token
            End If
            request.Accept = "application/json"
            request.Method = requestMethod
            If requestMethod = "POST" Or requestMethod = "PUT" Then
                Try
                    request.ContentType = "application/json"
                    request.ContentLength = bytesToWrite.Length
                    newStream = CType(request.GetRequestStream(), Stream)
                    newStream.Write(bytesToWrite, 0, bytesToWrite.Length)
                Catch ex As Exception
                    Return Nothing
                Finally
                    If newStream IsNot Nothing Then newStream.Close()
                End Try
            End If
            Try
                response = CType(request.GetResponse(), HttpWebResponse)
                reader = New StreamReader(response.GetResponseStream())
                strResponse = reader.ReadToEnd()
            Catch ex As Exception
                Return Nothing
            Finally
                If response IsNot Nothing Then response.Close()
            End Try
        End If
        ' Denied and empty replies are never cached, so a later call goes back to the server.
        If Not String.IsNullOrEmpty(strResponse) AndAlso Not strResponse.Contains("Authorization has been denied for this request.") Then
            AddToPropertyBag(oLibrary.PropertyBag, strCacheKey, strResponse)
        End If
        Return strResponse
    End Function

    ''' <summary>
    ''' Deserialises with JavaScriptSerializer, which yields Dictionary(Of String, Object) for
    ''' objects and Object() for arrays. The searches below rely on those exact types. Empty or
    ''' invalid text gives Nothing.
    ''' </summary>
    Private Shared Function JSON_ConvertJSONtoObject(strInput As String) As Object
        If Not String.IsNullOrEmpty(strInput) Then
            Try
                Dim serializer As New JavaScriptSerializer()
                Dim result As Object = serializer.Deserialize(Of Object)(strInput)
                Return result
            Catch
                'do nothing
            End Try
        End If
        Return Nothing
    End Function

    Private Shared Function JSON_GetFirstValueByKey(strKey As String, strJSON As String) As Object
        Dim oJSON As Object = JSON_ConvertJSONtoObject(strJSON)
        Return JSON_GetFirstValueByKey(strKey, oJSON)
    End Function

    ''' <summary>
    ''' Depth-first search for a key. A dictionary's own key is checked before its children,
    ''' children are searched in order, and the first non-null hit is returned. A key present with a
    ''' null value reads as not found, so siblings are still searched. Example:
    ''' {"a":{"Id":"5"},"Id":"9"} gives "9".
    ''' </summary>
    Private Shared Function JSON_GetFirstValueByKey(strKey As String, oJSON As Object) As Object
        If oJSON IsNot Nothing Then
            If oJSON.GetType Is GetType(Dictionary(Of String, Object)) Then
                Dim kvpair As KeyValuePair(Of String, Object)
                If oJSON.ContainsKey(strKey) Then
                    Return oJSON.Item(strKey)
                Else
                    ' Children are searched only when they are dictionaries or arrays; scalar
                    ' values are skipped.
                    For Each kvpair In oJSON
                        If kvpair.Value IsNot Nothing Then
                            If kvpair.Value.GetType Is GetType(Dictionary(Of String, Object)) OrElse kvpair.Value.GetType Is GetType(Object()) Then
                                Dim objValue As Object = JSON_GetFirstValueByKey(strKey, kvpair.Value)
                                If objValue IsNot Nothing Then
                                    Return objValue
                                End If
                            End If
                        End If
                    Next
                End If
            ElseIf oJSON.GetType Is GetType(Object()) Then
                Dim objXP As Object
                For Each objXP In oJSON
                    If objXP IsNot Nothing AndAlso (objXP.GetType Is GetType(Dictionary(Of String, Object)) OrElse objXP.GetType Is GetType(Object())) Then
                        Dim objValue As Object = JSON_GetFirstValueByKey(strKey, objXP)
                        If objValue IsNot Nothing Then
                            Return objValue
                        End If
                    End If
                Next
            End If
        End If
        Return Nothing
    End Function

    Private Shared Function JSON_GetFirstNodeKeyValue(strKey As String, strValue As String, strJSON As String) As Object
        Dim oJSON As Object = JSON_ConvertJSONtoObject(strJSON)
        Return JSON_GetFirstNodeKeyValue(strKey, strValue, oJSON)
    End Function

    ''' <summary>
    ''' Returns the first dictionary node whose strKey value equals strValue, searched in the same
    ''' order, such as the object holding "Relationship":"ParentQuote". The node itself is returned,
    ''' not the value.
    ''' </summary>
    Private Shared Function JSON_GetFirstNodeKeyValue(strKey As String, strValue As String, oJSON As Object) As Object
        If oJSON IsNot Nothing Then
            If oJSON.GetType Is GetType(Dictionary(Of String, Object)) Then
                Dim kvpair As KeyValuePair(Of String, Object)
                If oJSON.ContainsKey(strKey) AndAlso oJSON(strKey) = strValue Then
                    Return oJSON
                Else
                    For Each kvpair In oJSON
                        If kvpair.Value IsNot Nothing Then
                            If kvpair.Value.GetType Is GetType(Dictionary(Of String, Object)) OrElse kvpair.Value.GetType Is GetType(Object()) Then
                                Dim objValue As Object = JSON_GetFirstNodeKeyValue(strKey, strValue, kvpair.Value)
                                If objValue IsNot Nothing Then
                                    Return objValue
                                End If
                            End If
                        End If
                    Next
                End If
            ElseIf oJSON.GetType Is GetType(Object()) Then
                Dim objXP As Object
                For Each objXP In oJSON
                    If objXP IsNot Nothing AndAlso (objXP.GetType Is GetType(Dictionary(Of String, Object)) OrElse objXP.GetType Is GetType(Object())) Then
                        Dim objValue As Object = JSON_GetFirstNodeKeyValue(strKey, strValue, objXP)
                        If objValue IsNot Nothing Then
                            Return objValue
                        End If
                    End If
                Next
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Asks the slot 2 API for its server time, bypassing the reply cache so the time is current.
    ''' useUTC picks "ServerTimeUTC" over "ServerTimeLocalToServer". On any failure TryParse leaves
    ''' the default DateTime, so callers get the minimum date rather than an error.
    ''' </summary>
    Private Shared Function API_GetServerDateTime(oLibrary As AVSALibrary, useUTC As Boolean) As DateTime
        Dim oCustomWebAPISettings As CustomWebAPISettings = GetMilenixSettings_API_FENMEROWebCP_Custom()
        Dim dtResult As DateTime
        Dim requestMethod As String = "GET"
        Dim endpointSpecification As String = "/Milenix/dataexport/ServerDateTime"
        Dim inputData As String = String.Empty
        Dim strWebAPIResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oCustomWebAPISettings, requestMethod, endpointSpecification, inputData, False)
        Dim strFieldOrPropertyName As String = "ServerTimeLocalToServer"
        If useUTC Then
            strFieldOrPropertyName = "ServerTimeUTC"
        End If
        Dim oValue As Object = JSON_GetFirstValueByKey(strFieldOrPropertyName, strWebAPIResponse)
        DateTime.TryParse(oValue, dtResult)
        Return dtResult
    End Function

    ''' <summary>
    ''' Finds a quote's ID by number with an OData-style filter in which single quotes are doubled,
    ''' so AB'12 becomes AB''12. Returns the first "Id" string anywhere in the reply, or Nothing.
    ''' </summary>
    Private Shared Function API_GetQuoteID(oLibrary As AVSALibrary, strQuoteNumber As String) As String
        Dim oCustomWebAPISettings As CustomWebAPISettings = GetMilenixSettings_API_FENMEROWebCP()
        Dim requestMethod As String = "GET"
        Dim endpointSpecification As String = "/quotes?$select=*&$filter=QuoteNumber eq '" + Replace(strQuoteNumber, "'", "''") + "'&$count=true&$skip=0"
        Dim inputData As String = String.Empty
        Dim strWebAPIResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oCustomWebAPISettings, requestMethod, endpointSpecification, inputData, True)
        Dim oValue As Object = JSON_GetFirstValueByKey("Id", strWebAPIResponse)
        If oValue IsNot Nothing AndAlso oValue.GetType Is GetType(String) Then
            Return CStr(oValue)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same query as API_GetQuoteID, but returns the whole parsed reply.
    ''' </summary>
    Private Shared Function API_GetQuoteInfo(oLibrary As AVSALibrary, strQuoteNumber As String) As Object
        Dim oCustomWebAPISettings As CustomWebAPISettings = GetMilenixSettings_API_FENMEROWebCP()
        Dim requestMethod As String = "GET"
        Dim endpointSpecification As String = "/quotes?$select=*&$filter=QuoteNumber eq '" + Replace(strQuoteNumber, "'", "''") + "'&$count=true&$skip=0"
        Dim inputData As String = String.Empty
        Dim strWebAPIResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oCustomWebAPISettings, requestMethod, endpointSpecification, inputData, True)
        Return JSON_ConvertJSONtoObject(strWebAPIResponse)
    End Function

    Private Shared Function API_GetQuoteRelationships(oLibrary As AVSALibrary, strQuoteID As String) As Object
        ' An empty quote ID returns Nothing without any request.
        If String.IsNullOrEmpty(strQuoteID) Then
            Return Nothing
        End If
        Dim oCustomWebAPISettings As CustomWebAPISettings = GetMilenixSettings_API_FENMEROWebCP()
        Dim requestMethod As String = "GET"
        Dim endpointSpecification As String = "/quotes/" + strQuoteID + "/relationships"
        Dim inputData As String = String.Empty
        Dim strWebAPIResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oCustomWebAPISettings, requestMethod, endpointSpecification, inputData, True)
        Return JSON_ConvertJSONtoObject(strWebAPIResponse)
    End Function

    ''' <summary>
    ''' Finds the relationship node marked "ParentQuote" and returns the first QuoteNumber string
    ''' inside it. A missing ID, node or string gives Nothing.
    ''' </summary>
    Private Shared Function API_GetParentQuoteNumber(oLibrary As AVSALibrary, strQuoteID As String) As String
        If Not String.IsNullOrEmpty(strQuoteID) Then
            Dim oRelationships As Object = API_GetQuoteRelationships(oLibrary, strQuoteID)
            If oRelationships IsNot Nothing Then
                Dim oValue As Object = JSON_GetFirstNodeKeyValue("Relationship", "ParentQuote", oRelationships)
                Dim oValueQuoteNumber As Object = JSON_GetFirstValueByKey("QuoteNumber", oValue)
                If oValueQuoteNumber IsNot Nothing AndAlso oValueQuoteNumber.GetType Is GetType(String) Then
                    Return CStr(oValueQuoteNumber)
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the ParentQuote relationship node itself when it is a JSON object.
    ''' </summary>
    Private Shared Function API_GetParentQuoteInfo(oLibrary As AVSALibrary, strQuoteID As String) As Object
        If Not String.IsNullOrEmpty(strQuoteID) Then
            Dim oRelationships As Object = API_GetQuoteRelationships(oLibrary, strQuoteID)
            If oRelationships IsNot Nothing Then
                Dim oValue As Object = JSON_GetFirstNodeKeyValue("Relationship", "ParentQuote", oRelationships)
                If oValue IsNot Nothing AndAlso oValue.GetType Is GetType(Dictionary(Of String, Object)) Then
                    Return oValue
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Parsed lines of one quote from slot 1; the reply is cached per endpoint.
    ''' </summary>
    Private Shared Function API_GetQuoteLines(oLibrary As AVSALibrary, strQuoteID As String) As Object
        Dim oCustomWebAPISettings As CustomWebAPISettings = GetMilenixSettings_API_FENMEROWebCP()
        Dim requestMethod As String = "GET"
        Dim endpointSpecification As String = "/quotes/" + strQuoteID + "/lines"
        Dim inputData As String = String.Empty
        Dim strWebAPIResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oCustomWebAPISettings, requestMethod, endpointSpecification, inputData, True)
        Return JSON_ConvertJSONtoObject(strWebAPIResponse)
    End Function

    Private Shared Function API_GetQuoteChildLines(ByVal oLibrary As AVSALibrary, strQuoteID As String) As Object
        Dim oCustomWebAPISettings As CustomWebAPISettings = GetMilenixSettings_API_FENMEROWebCP()
        Dim requestMethod As String = "GET"
        Dim endpointSpecification As String = "/quotes/" + strQuoteID + "/childlines"
        Dim inputData As String = String.Empty
        Dim strWebAPIResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oCustomWebAPISettings, requestMethod, endpointSpecification, inputData, True)
        Return JSON_ConvertJSONtoObject(strWebAPIResponse)
    End Function

    ''' <summary>
    ''' Uses settings slot 4 and adds the environment in upper case, so "test" gives
    ''' "&amp;Env=TEST". Without an environment, the parameter is omitted.
    ''' </summary>
    Private Shared Function API_Milenix_GetQuoteChildLines(ByVal oLibrary As AVSALibrary, strQuoteID As String) As Object
        Dim oCustomWebAPISettings As CustomWebAPISettings = GetMilenixSettings_API_MilenixReportsWCF()
        Dim requestMethod As String = "GET"
        Dim endpointSpecification As String = "/GetQuoteChildLines?QuoteID=" + strQuoteID
        If Not String.IsNullOrEmpty(oCustomWebAPISettings.Environment) Then
            endpointSpecification += "&Env=" + oCustomWebAPISettings.Environment.ToUpper
        End If
        Dim inputData As String = String.Empty
        Dim strWebAPIResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oCustomWebAPISettings, requestMethod, endpointSpecification, inputData, True)
        Return JSON_ConvertJSONtoObject(strWebAPIResponse)
    End Function

    ''' <summary>
    ''' Parsed descriptions of one child line from slot 1; the ID is placed into the path as given.
    ''' </summary>
    Private Shared Function API_GetChildLineDescriptions(ByVal oLibrary As AVSALibrary, strChildLineID As String) As Object
        Dim oCustomWebAPISettings As CustomWebAPISettings = GetMilenixSettings_API_FENMEROWebCP()
        Dim requestMethod As String = "GET"
        Dim endpointSpecification As String = "/childlines/" + strChildLineID + "/descriptions"
        Dim inputData As String = String.Empty
        Dim strWebAPIResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oCustomWebAPISettings, requestMethod, endpointSpecification, inputData, True)
        Return JSON_ConvertJSONtoObject(strWebAPIResponse)
    End Function

    Private Shared Function API_Milenix_GetMacPacOrderData(ByVal oLibrary As AVSALibrary, strOrderNumber As String, iLineNumber As Integer) As Object
        Dim oCustomWebAPISettings As CustomWebAPISettings = GetMilenixSettings_API_MilenixWCFService()
        Dim requestMethod As String = "POST"
        Dim endpointSpecification As String = "/GetMacPacOrderData"
        Dim inputData As String = "{"
        inputData += """orderNumber"""
        inputData += ":"
        inputData += """" + strOrderNumber + """"
        inputData += ","
        inputData += """lineNumber"""
        inputData += ":"
        inputData += CStr(iLineNumber)
        inputData += ","
        inputData += """connectionKey"""
        inputData += ":"
        inputData += """"""
        inputData += "}"
        Dim strWebAPIResponse As String = API_Base_MakeOAuthWebAPICall(oLibrary, oCustomWebAPISettings, requestMethod, endpointSpecification, inputData, True)
        Return JSON_ConvertJSONtoObject(strWebAPIResponse)
    End Function

    Private Shared Sub API_Testing(ByVal oLibrary As AVSALibrary)
        Dim result1 As Object
        Dim strQuoteID As String = API_GetQuoteID(oLibrary, "868489")
        result1 = API_GetParentQuoteInfo(oLibrary, strQuoteID)

    End Sub



    ''' <summary>
    ''' A manufacturer user is always internal; any other user needs the internal-options security
    ''' setting. Nothing gives False.
    ''' </summary>
    Public Shared Function IsUserAuthorized_InternalOptions(ByVal oUserObject As ZALDETIA.User.clsUser) As Boolean

        If Not oUserObject Is Nothing Then

            If oUserObject.Manufacturer OrElse IsUserAuthorized_SecuritySetting(oUserObject, "Milenix_CanViewInternalOptions") Then
                Return True
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Matches the exact text &lt;Name value="1" /&gt; in the security XML. Other spacing, quoting
    ''' or value fails, as does an empty name or empty XML.
    ''' </summary>
    Public Shared Function IsUserAuthorized_SecuritySetting(ByVal oUserObject As ZALDETIA.User.clsUser, ByVal strSecuritySettingName As String) As Boolean
        If oUserObject IsNot Nothing AndAlso oUserObject.SecurityXML IsNot Nothing AndAlso oUserObject.SecurityXML <> "" AndAlso strSecuritySettingName <> "" Then
            If oUserObject.SecurityXML.Contains("<" + strSecuritySettingName + " value=" + ChrW(34) + "1" + ChrW(34) + " />") Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Inserts or replaces, so storing the same key twice keeps the newest value. The bag must not
    ''' be Nothing.
    ''' </summary>
    Public Shared Sub AddToPropertyBag(ByVal APropertyBag As System.Collections.Hashtable, ByVal Key As Object, ByVal Value As Object)
        ' if key already esists, replace value.  Otherwise add to bag
        If APropertyBag.Contains(Key) Then
            APropertyBag(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If
    End Sub

    ''' <summary>
    ''' Hashtable indexing returns Nothing for a missing key, so a miss and a stored Nothing look
    ''' the same. A Nothing bag also gives Nothing.
    ''' </summary>
    Public Shared Function FindProperty(ByVal APropertyBag As System.Collections.Hashtable, ByVal FindKey As Object) As Object
        Dim existingValue As Object = Nothing
        If Not IsNothing(APropertyBag) Then
            existingValue = APropertyBag.Item(FindKey)
        End If
        Return existingValue
    End Function

End Class
