' Builds the customer-facing description groups for a line item and writes them into the common's
' short description and extra fields. GenerateDescriptions is the entry point and takes one of two
' paths. A common with no windows has its groups built here directly, using a window or mull list
' linked through its property bag. A common with windows goes through the base generator, then
' gets common properties and lead-time fields. Desc_AddCustomDescriptionGroups picks one of three
' builder sets, and each DescBuild_ routine appends one configured, de-duplicated
' clsDescriptionGroup to the shared list.
#Region " Imports "
Imports System.Drawing
Imports System.ComponentModel

Imports WeltaRia.PKLibrary.clsDescription
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.CommonConstants
#End Region

Partial Public Class Description
    Inherits NonCS_Description

    ''' <summary>
    ''' Adds no setup beyond what the base class constructor does.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns the Boolean True boxed as Object, so each If that tests it converts it back and
    ''' always takes the custom branch.
    ''' </summary>
    Private Function RunCustomDescription() As Object
        Return True
    End Function

    ''' <summary>
    ''' Renames each extra field whose name begins with the short-description prefix, so both
    ''' generation paths expose the same field names.
    ''' </summary>
    Private Sub RemoveShortDescriptionFromExtraFields(ByVal SourceCommon As AVSACommon)
        ' added so that display is standard across all custom descriptions
        For index As Integer = 0 To SourceCommon.ExtraFields.Count - 1
            If SourceCommon.ExtraFields(index).Name.StartsWith("Description_ShortDescription") Then
                ' Replace with start 1 and count 1 rewrites only the first occurrence, e.g.
                ' "Description_ShortDescription_Color" becomes "Description_Color".
                SourceCommon.ExtraFields(index).Name = Replace(SourceCommon.ExtraFields(index).Name, "Description_ShortDescription", "Description", 1, 1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' PopulateLegacyCallouts runs first on every call, before either path reads the common.
    ''' </summary>
    Public Overrides Sub GenerateDescriptions(ByVal SourceCommon As AVSACommon)
        PopulateLegacyCallouts(SourceCommon)

        ' Window-less path: groups come only from the custom builders here, since the base
        ' generator is never reached for such a common.
        If SourceCommon.Windows.Count = 0 Then
            Dim DescriptionClass As New clsDescription
            Dim DescGroupList As New List(Of clsDescriptionGroup)
            ' With no windows, the isCGI and isOtherMilenix flags stay False, so this call always
            ' takes the linked-window builder path.
            DescGroupList = Desc_AddCustomDescriptionGroups(SourceCommon, DescriptionClass, DescGroupList)
            DescriptionClass.DescGroupList.AddRange(DescGroupList)
            ' Builders append groups in call order, so this sort by the groups' Order values is
            ' what fixes their final display order.
            DescriptionClass.DescGroupList.Sort(New SortDescGroupByOrder(0))

            ' Only the full text of the base line-item build is kept; it becomes the short
            ' description before the field rename below.
            SourceCommon.ShortDescription = MyBase.Desc_BuildLineItemDescription(SourceCommon, DescriptionClass).FullLineItemDescription
            RemoveShortDescriptionFromExtraFields(SourceCommon)
        End If

        ' Stops window-less commons here, so they never get SetCommonProperties or lead-time
        ' fields.
        If SourceCommon.Windows.Count = 0 Then Exit Sub

        ' The renaming must run after the base generator, because that call is what produces the
        ' prefixed extra fields on this path.
        MyBase.GenerateDescriptions(SourceCommon)
        RemoveShortDescriptionFromExtraFields(SourceCommon)
        Call SetCommonProperties(SourceCommon)

        ' The same common is passed as both arguments, so lead-time fields are read from and
        ' written to this one item.
        AddLeadTimeExtraDataFields(SourceCommon, SourceCommon)
    End Sub

    Public Overrides Function Desc_OverrideDescriptionGroupText(ByVal strDescriptionGroupName As String, ByVal strStandardDescription As String _
                                                            , ByVal DescGroup As clsDescriptionGroup, ByVal SourceCommon As VSACommon) As String
        ' Because RunCustomDescription always yields True, any non-Nothing group name reaches the
        ' base method with an empty standard description; a Nothing name keeps the text it was
        ' given.
        If RunCustomDescription() Then
            If Not strDescriptionGroupName Is Nothing Then
                strStandardDescription = ""
            End If
        End If

        Return MyBase.Desc_OverrideDescriptionGroupText(strDescriptionGroupName, strStandardDescription, DescGroup, SourceCommon)
    End Function

    ''' <summary>
    ''' Add groups to the end of the order.
    ''' </summary>
    Public Overrides Function Desc_AddCustomDescriptionGroups(ByVal SourceCommon As VSACommon, ByVal DescriptionClass As clsDescription, ByVal DescGroupList As List(Of clsDescriptionGroup)) As List(Of clsDescriptionGroup)
        ' Chooses one of three builder sets. isCGI wins over isOtherMilenix, and only the last two
        ' sets also get the eight QA-list groups.
        If RunCustomDescription() Then

            Dim isOtherMilenix As Boolean = False
            Dim isCGI As Boolean = False
            ' Only the first window is inspected, and Windows(0) is never read when the list is
            ' empty.
            If SourceCommon.Windows.Count > 0 AndAlso Not SourceCommon.Windows(0) Is Nothing Then
                ' Or does not short-circuit, so all four checks run even after one matches.
                If CC_IsOtherMilenixItem(SourceCommon.Windows(0)) Or CC_IsOtherMilenixPart(SourceCommon.Windows(0)) _
                    Or CC_IsLinealBulkParts(SourceCommon.Windows(0)) Or CC_IsSpecialOrderItem(SourceCommon.Windows(0)) Then
                    isOtherMilenix = True
                End If

                ' Both checks must hold. And also evaluates both, with no short-circuit.
                If CC_IsCGImyQ(SourceCommon.Windows(0)) And CC_IsInspire(SourceCommon.Windows(0)) Then
                    isCGI = True
                End If
            End If

            If isCGI Then
                DescBuild_CGI_Inspire(SourceCommon, DescriptionClass, DescGroupList)
            Else
                If isOtherMilenix Then
                    DescBuild_Product_ByWindowsetName(SourceCommon, DescriptionClass, DescGroupList)
                Else
                    ' Nothing unless the common has no windows and its property bag holds a linked
                    ' window, so builders below must accept a Nothing linked window.
                    Dim oLinkedWindow As AWindow = DescBuild_ReturnAdditionalLineItem_LinkedWindow(SourceCommon)
                    Call DescBuild_AdditionalLineItem(SourceCommon, oLinkedWindow, DescriptionClass, DescGroupList)
                    Call DescBuild_ProductName(SourceCommon, oLinkedWindow, DescriptionClass, DescGroupList)
                    Call DescBuild_ProductGroup(SourceCommon, oLinkedWindow, DescriptionClass, DescGroupList)
                    Call DescBuild_Product_ByCallout(SourceCommon, oLinkedWindow, DescriptionClass, DescGroupList)

                    Call DescBuild_WrappingDimensions(SourceCommon, oLinkedWindow, DescriptionClass, DescGroupList)
                    Call DescBuild_IndividualDimensions(SourceCommon, oLinkedWindow, DescriptionClass, DescGroupList)
                    Call DescBuild_RadiusGeoDimensions(SourceCommon, oLinkedWindow, DescriptionClass, DescGroupList)
                    Call DescBuild_Sash(SourceCommon, oLinkedWindow, DescriptionClass, DescGroupList)
                    Call DescBuild_StilesAndRails(SourceCommon, oLinkedWindow, DescriptionClass, DescGroupList)
                    Call DescBuild_Mulls(SourceCommon, oLinkedWindow, DescriptionClass, DescGroupList)
                End If

                ' The first group name stays fixed while the second steps through eight names:
                ' four expanded/basic description/abbreviated names, then the same four with an
                ' _Internal suffix. Each call passes the same list, so groups build up in that
                ' order.
                Dim strPCHostGroup1 As String = "ExpandedDescription"
                Dim strPCHostGroup2 As String = ""

                strPCHostGroup2 = "ExpandedDescription"
                Call DescBuild_QAList(SourceCommon, DescriptionClass, DescGroupList, strPCHostGroup2, strPCHostGroup1)
                strPCHostGroup2 = "ExpandedAbbreviated"
                Call DescBuild_QAList(SourceCommon, DescriptionClass, DescGroupList, strPCHostGroup2, strPCHostGroup1)
                strPCHostGroup2 = "BasicDescription"
                Call DescBuild_QAList(SourceCommon, DescriptionClass, DescGroupList, strPCHostGroup2, strPCHostGroup1)
                strPCHostGroup2 = "BasicAbbreviated"
                Call DescBuild_QAList(SourceCommon, DescriptionClass, DescGroupList, strPCHostGroup2, strPCHostGroup1)
                strPCHostGroup2 = "ExpandedDescription_Internal"
                Call DescBuild_QAList(SourceCommon, DescriptionClass, DescGroupList, strPCHostGroup2, strPCHostGroup1)
                strPCHostGroup2 = "ExpandedAbbreviated_Internal"
                Call DescBuild_QAList(SourceCommon, DescriptionClass, DescGroupList, strPCHostGroup2, strPCHostGroup1)
                strPCHostGroup2 = "BasicDescription_Internal"
                Call DescBuild_QAList(SourceCommon, DescriptionClass, DescGroupList, strPCHostGroup2, strPCHostGroup1)
                strPCHostGroup2 = "BasicAbbreviated_Internal"
                Call DescBuild_QAList(SourceCommon, DescriptionClass, DescGroupList, strPCHostGroup2, strPCHostGroup1)
            End If
        End If

        ' The base method receives the list already holding the custom groups, and its return
        ' value is what callers get.
        Return MyBase.Desc_AddCustomDescriptionGroups(SourceCommon, DescriptionClass, DescGroupList)
    End Function

    ''' <summary>
    ''' Looks up an object stored under the common's ID plus a fixed suffix, e.g. ID 42 gives key
    ''' "42Linked Window by Common for Descriptions". It returns Nothing when the common has
    ''' windows, has no property bag, or lacks the key.
    ''' </summary>
    Private Function DescBuild_ReturnAdditionalLineItem_LinkedWindow(ByVal SourceCommon As VSACommon) As AWindow
        Dim oReturnUnit As AWindow = Nothing
        Dim oVSAHT As Hashtable = Nothing
        If SourceCommon.Windows.Count = 0 Then
            oVSAHT = SourceCommon.PropertyBag
            If Not oVSAHT Is Nothing Then
                Dim strLinkWindowKey As String = SourceCommon.ID.ToString & "Linked Window by Common for Descriptions"
                Dim bKey As Boolean = oVSAHT.Contains(strLinkWindowKey)
                Dim oObjValue As Object

                If bKey = True Then 'Can this Common be pathway in?
                    oObjValue = oVSAHT.Item(strLinkWindowKey)
                    ' Implicit conversion from Object. A stored value that is not an AWindow
                    ' throws InvalidCastException here instead of returning Nothing.
                    oReturnUnit = oObjValue
                End If
            End If
        End If

        Return oReturnUnit
    End Function

    ''' <summary>
    ''' Same lookup as the linked-window function but with a different key suffix, giving a MullList
    ''' or Nothing.
    ''' </summary>
    Private Function DescBuild_ReturnAdditionalLineItem_LinkedMulls(ByVal SourceCommon As VSACommon) As MullList
        Dim oReturnMulls As MullList = Nothing
        Dim oVSAHT As Hashtable = Nothing
        If SourceCommon.Windows.Count = 0 Then
            oVSAHT = SourceCommon.PropertyBag
            If Not oVSAHT Is Nothing Then
                Dim strLinkWindowKey As String = SourceCommon.ID.ToString & "Linked Mulls by Common for Descriptions"
                Dim bKey As Boolean = oVSAHT.Contains(strLinkWindowKey)
                Dim oObjValue As Object

                If bKey = True Then 'Can this Common be pathway in?
                    oObjValue = oVSAHT.Item(strLinkWindowKey)
                    oReturnMulls = oObjValue
                End If
            End If
        End If

        Return oReturnMulls
    End Function

    ''' <summary>
    ''' Returns "" when no window is linked. Otherwise the product code is first collapsed to a
    ''' wildcard pattern, and the attribute is looked up against the linked window with the fixed
    ''' table key and "-" as given.
    ''' </summary>
    Private Function DescBuild_ReturnAdditionalLineItem_AttrLookup(ByVal oLinkedWindow As AWindow, ByVal strDescrGroup As String, ByVal strCommonProductCode As String) As String
        Dim strReturnValue As String = ""
        If Not oLinkedWindow Is Nothing Then
            Dim strProductCode As String = DescBuild_ReturnAdditionalLineItem_WildcardLookup(strCommonProductCode)
            strReturnValue = CommonConstants.PK_LookupAttribute(oLinkedWindow, "302", strDescrGroup, strProductCode, "-")
        End If

        Return strReturnValue
    End Function

    ''' <summary>
    ''' Checks run in order on the already rewritten value, so a later match can override an earlier
    ''' one. "Top Sash" becomes "* Sash *", and "Panel Insert" becomes "Door Panel *". "Sash
    ''' Limiter" stays unchanged. A Nothing input throws on the first StartsWith.
    ''' </summary>
    Private Function DescBuild_ReturnAdditionalLineItem_WildcardLookup(ByVal strCommonProductCode As String) As String
        Dim strReturnValue As String = strCommonProductCode

        If strReturnValue.StartsWith("Operating Panel") Then strReturnValue = "Operating Panel *"
        If strReturnValue.StartsWith("Stationary Panel") Then strReturnValue = "Stationary Panel *"
        If strReturnValue.StartsWith("Door Panel") Then strReturnValue = "Door Panel *"
        ' Once a value becomes "Door Panel *" or "Operating Panel *", it no longer contains
        ' "Glass", so "Door Panel Glass" stays "Door Panel *".
        If strReturnValue.Contains("Glass") Then strReturnValue = "Glass *"
        If strReturnValue.Contains("Grille") Then strReturnValue = "Removable Grille"
        If strReturnValue.StartsWith("Panel") Then strReturnValue = "Door Panel *"
        If strReturnValue.StartsWith("Field Mull") Then strReturnValue = "Field Mull Kit"
        If Not strReturnValue.Contains("Limiter") AndAlso (strReturnValue.StartsWith("Sash") Or strReturnValue.EndsWith("Sash")) Then strReturnValue = "* Sash *"

        Return strReturnValue
    End Function

    ''' <summary>
    ''' Builds the lookup key, then resolves it through the attribute table with the fixed key and
    ''' "-" separator.
    ''' </summary>
    Private Function DescBuild_ReturnUnitType_AttrLookup(ByVal oWindow As AWindow, ByVal strDescrGroup As String) As String
        Dim strReturnValue As String = ""

        ' A window in the "Parts" series that is not field service is keyed as "Parts-" plus its
        ' product tree name instead of by unit type.
        If oWindow.SeriesName = "Parts" And CC_IsFieldService(oWindow) = False Then
            strReturnValue = "Parts" & "-" & CustomString("ReturnProductTreeName", Nothing, oWindow)
        Else
            strReturnValue = DescBuild_ReturnUnitType(oWindow)
        End If

        Return CommonConstants.PK_LookupAttribute(oWindow, "362", strDescrGroup, strReturnValue, "-")
    End Function

    ''' <summary>
    ''' Field-service windows report their "Replacement Item" answer in place of "Unit Type". Both
    ''' read the current back-end value of the "Unit" question.
    ''' </summary>
    Private Function DescBuild_ReturnUnitType(ByVal oWindow As AWindow) As String
        Dim strReturnValue As String = ""

        If CC_IsFieldService(oWindow) Then
            strReturnValue = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True)
        Else
            strReturnValue = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        End If

        Return strReturnValue
    End Function

    ''' <summary>
    ''' Adds an Order 3 group listing each qualifying unit's windowset name, with facing appended,
    ''' keyed by the window's visual indicator.
    ''' </summary>
    Private Sub DescBuild_ProductName(ByVal SourceCommon As VSACommon, ByVal oLinkedWindow As AWindow, ByVal DescriptionClass As clsDescription, ByVal DescGroupList As List(Of clsDescriptionGroup))
        Dim DescGroup As Object = New clsDescriptionGroup(SourceCommon)
        Dim oWin As AWindow
        Dim oWin2 As Window
        Dim strExtendedDescription As String
        Dim subUnitWindowList As New WindowList
        Dim oSubDesc As Object
        With DescGroup
            .AddToLineItemShortDescription = True
            .FormattedGroupDescription = "Product Name"
            .HeaderBackEndName = "Product Name"
            .HeaderDisplayName = "Product Name"
            .LocationPrefix = "Unit"
            .Order = 3
            .RemoveDuplicates = True
            .ShowHeaderName = True
            .ShowLocationPrefix = True
            .ShowPrefixOnSingleEntry = False
        End With

        If SourceCommon.Windows.Count > 0 Then
            For Each oWin In SourceCommon.Windows
                Dim strUnitType = DescBuild_ReturnUnitType(oWin)
                'some component part kits need to be shown for the lead time but are not to be sold in the Unit so skip
                'Component Part Kit
                If strUnitType = "Component Part Kit" Then
                    ' Exit For leaves only this inner loop. The kit window is added once if any of
                    ' its sub-units is included.
                    For Each oWin2 In CommonConstants.FindSubUnits(oWin, "")
                        If CC_IsSubUnitIncludedComponentParts(oWin2) Then
                            subUnitWindowList.Add(oWin)
                            Exit For
                        End If
                    Next
                Else
                    subUnitWindowList.Add(oWin)
                End If
            Next
        Else
            ' For a window-less common, the linked window is listed only when its attribute lookup
            ' returns the exact string "True".
            If Not oLinkedWindow Is Nothing AndAlso DescBuild_ReturnAdditionalLineItem_AttrLookup(oLinkedWindow, "DescBuild_ProductName", SourceCommon.ProductCode) = "True" Then
                subUnitWindowList.Add(oLinkedWindow)
            End If
        End If

        For Each oWin In subUnitWindowList
            strExtendedDescription = oWin.ParentWindowset.Name
            If oWin.ParentWindowset.Facing = FacingTypes.Left Then
                strExtendedDescription &= " (Left Facing)"
            ElseIf oWin.ParentWindowset.Facing = FacingTypes.Right Then
                strExtendedDescription &= " (Right Facing)"
            End If
            oSubDesc = New clsSubDescription
            With oSubDesc
                .Desc = strExtendedDescription
                .ID = oWin.VisualIndicator
                .Unique_IDs = oWin.VisualIndicator
            End With
            DescGroup.SubDescList.add(oSubDesc)
        Next

        ' Duplicates are removed before formatting, so the formatted text reflects only unique
        ' entries.
        DescGroup = Desc_RemoveDuplicates(SourceCommon, DescriptionClass, DescGroup)
        DescGroup = Desc_FormatGroupDescription(SourceCommon, DescriptionClass, DescGroup)
        DescGroupList.Add(DescGroup)
    End Sub

    ''' <summary>
    ''' Adds one Order 1 group whose text is a two-line message chosen by the first window's status.
    ''' Only statuses "CONFIG_COMPLETE" and "INELIGIBLE" get special wording, and any other value
    ''' gives the incomplete message.
    ''' </summary>
    Private Sub DescBuild_CGI_Inspire(ByVal SourceCommon As VSACommon, ByVal DescriptionClass As clsDescription _
                                        , ByVal DescGroupList As List(Of clsDescriptionGroup), Optional ByVal bShowAssyID As Boolean = False)
        Dim DescGroup As Object = New clsDescriptionGroup(SourceCommon)
        With DescGroup
            .AddToLineItemShortDescription = True
            .HeaderBackEndName = "myQ Pet Portal"
            .HeaderDisplayName = "myQ Pet Portal"
            .LocationPrefix = "Unit"
            .Order = 1
            .RemoveDuplicates = True
            .ShowHeaderName = True
            .ShowLocationPrefix = True
            .ShowPrefixOnSingleEntry = False

            ' Windows(0) is available here because the caller sets isCGI only when the window list
            ' is non-empty.
            Dim strStatus As String = CustomString("ReturnCGIInspireVendoStatus", Nothing, SourceCommon.Windows(0))
            If strStatus = "CONFIG_COMPLETE" Then
                .FormattedGroupDescription = "Congratulations, you finished designing your myQ Pet Portal." & Chr(13) & Chr(10) & _
                    "Please click 'Next Step' to schedule your site visitation."
            ElseIf strStatus = "INELIGIBLE" Then
                .FormattedGroupDescription = "Your myQ Pet Portal is ineligible at this time." & Chr(13) & Chr(10) & _
                    "Please click 'Next Step' to request a refund."
            Else
                .FormattedGroupDescription = "Your myQ Pet Portal is incomplete." & Chr(13) & Chr(10) & _
                    "Please click 'Edit' to finish configuring your Pet Portal."
            End If
        End With

        DescGroupList.Add(DescGroup)
    End Sub

    ''' <summary>
    ''' Adds an Order 1 "Product" group with one entry per window, naming that window's windowset.
    ''' </summary>
    Private Sub DescBuild_Product_ByWindowsetName(ByVal SourceCommon As VSACommon, ByVal DescriptionClass As clsDescription _
                                        , ByVal DescGroupList As List(Of clsDescriptionGroup), Optional ByVal bShowAssyID As Boolean = False)
        Dim DescGroup As Object = New clsDescriptionGroup(SourceCommon)
        Dim oWin As Window
        Dim oWindowSet As WindowSet
        Dim bIsInList As Boolean
        With DescGroup
            .AddToLineItemShortDescription = True
            .FormattedGroupDescription = "Product"
            .HeaderBackEndName = "Product"
            .HeaderDisplayName = "Product"
            .LocationPrefix = "Unit"
            .Order = 1
            .RemoveDuplicates = True
            .ShowHeaderName = True
            .ShowLocationPrefix = True
            .ShowPrefixOnSingleEntry = False
        End With

        ' Builds the distinct windowsets in first-seen order, matching by reference (Is) rather
        ' than by name.
        Dim WindowSetList As New WindowSetList
        For Each oWin In SourceCommon.Windows
            If WindowSetList.Count = 0 Then
                WindowSetList.Add(oWin.ParentWindowset)
            Else
                bIsInList = False
                For Each oWindowSet In WindowSetList
                    If oWin.ParentWindowset Is oWindowSet Then
                        bIsInList = True
                        Exit For
                    End If
                Next
                If bIsInList = False Then
                    WindowSetList.Add(oWin.ParentWindowset)
                End If
            End If
        Next

        ' Gives each window an entry with a 1-based window index as its ID, while i tracks the
        ' 1-based position of its windowset. With windows A and C in set X and B in set Y, the
        ' entries are X(1), Y(2), X(3).
        For miWin As Integer = 0 To SourceCommon.Windows.Count - 1
            Dim i As Integer = 0
            For Each oWindowSet In WindowSetList
                i += 1
                If SourceCommon.Windows(miWin).ParentWindowSet Is oWindowSet Then
                    Dim oSubDesc As Object = New clsSubDescription
                    With oSubDesc
                        .Desc = oWindowSet.Name
                        If bShowAssyID Then .descr &= " (Assy " & CStr(i) & ")"
                        .ID = miWin + 1
                        .Unique_IDs = miWin + 1
                    End With
                    DescGroup.SubDescList.add(oSubDesc)
                End If
            Next
        Next

        ' RemoveDuplicates then folds repeated windowset names, as the group's RemoveDuplicates
        ' setting asks.
        DescGroup = Desc_RemoveDuplicates(SourceCommon, DescriptionClass, DescGroup)
        DescGroup = Desc_FormatGroupDescription(SourceCommon, DescriptionClass, DescGroup)
        DescGroupList.Add(DescGroup)
    End Sub

End Class
