' Three builders each make one description group with a header, an order value and a "Unit"
' location prefix, fill it with sub-descriptions, and then pass it through Desc_RemoveDuplicates
' and Desc_FormatGroupDescription before appending it to the caller's DescGroupList. The
' additional-line-item builder runs only when the source has no windows of its own. It describes a
' loose part from the series names and visual indicators of the linked window or of that window's
' sub mull group. The product builder and the product-group builder both split windows into
' callout lists and label each window with the 1-based position of the list that holds it. The
' order values are 2, 10 and 5.
Imports System.Math
Imports System.Array
Imports ZALDETIA.ProductKit30
Imports ZALDETIA.ProductKit20
Imports ZALDETIA.ProductKit00
Imports WeltaRia
Imports ZALDETIA.ProductKit3
Imports ZALDETIA.ProductKit2
Imports ZALDETIA.ProductKitData

Partial Public Class Description
    Inherits NonCS_Description

#Region "Description Builder"


    ' *******************************  DESCRIPTION BUILD FUNCTIONS ****************************************************

    Private Sub DescBuild_AdditionalLineItem(ByVal SourceCommon As VSACommon, ByVal oLinkedWindow As AWindow, ByVal DescriptionClass As clsDescription, ByVal DescGroupList As List(Of clsDescriptionGroup))
        ' Any source that has its own windows is skipped entirely, so no group is added to
        ' DescGroupList for it.
        If SourceCommon.Windows.Count > 0 Then Exit Sub
        ' This is declared as Object, so the members set below and SubDescList.add are resolved
        ' late-bound at run time.
        Dim DescGroup As Object = New clsDescriptionGroup(SourceCommon)
        With DescGroup
            .AddToLineItemShortDescription = True
            .FormattedGroupDescription = "Additional Line Item"
            .HeaderBackEndName = "Additional Line Item"
            .HeaderDisplayName = "Additional Line Item"
            .LocationPrefix = "Unit"
            .Order = 2
            .RemoveDuplicates = True
            .ShowHeaderName = True
            .ShowLocationPrefix = True
            .ShowPrefixOnSingleEntry = False
        End With

        Dim ComponentPartDescription As Object = New clsSubDescription
        Dim WindowList As New WindowList

        Dim sSeriesPrefix As String, sDescriptor As String, sDescAppend As String = "", sNewDescAppend As String = "", sNewDesc As String = ""
        Dim bFSCSlidingDoor As Boolean
        Dim bFSCSlidingDoorTransom As Boolean
        Dim sSlidingDoorMaterial As String
        Dim oWindow As AWindow

        Const sQuestionBEName As String = "DescBuild_AdditionalLineItem"

        Dim oAssociatedWindow As AWindow
        Dim SMG As MullHelpers.SubMullGroup

        ' Don't use width or height on line items.

        If oLinkedWindow IsNot Nothing Then
            ' The attribute lookup selects where the windows come from. Only "Window" and "SMG"
            ' are acted on, so any other result, or a missing linked window, leaves WindowList
            ' empty and the description becomes just "Loose " followed by the product code.
            sNewDescAppend = DescBuild_ReturnAdditionalLineItem_AttrLookup(oLinkedWindow, sQuestionBEName, SourceCommon.ProductCode)

        End If


        Select Case sNewDescAppend
            Case "Window"
                If oLinkedWindow IsNot Nothing Then WindowList.Add(oLinkedWindow)

            Case "SMG"
                If oLinkedWindow IsNot Nothing Then
                    ' The "SMG" case uses every non-null window of the linked window's sub mull
                    ' group instead of the linked window alone.
                    SMG = GetSMGFromWindow(oLinkedWindow)
                    If SMG.WIDs.Count > 0 Then
                        For Each oAssociatedWindow In SMG.WIDs
                            If oAssociatedWindow IsNot Nothing Then WindowList.Add(oAssociatedWindow)
                        Next
                    End If
                End If

        End Select

        ' Each window contributes a series prefix to a "/"-joined list and a visual indicator to a
        ' ", "-joined list.
        For Each oWindow In WindowList
            sSeriesPrefix = oWindow.SeriesName
            ' Series suffixes are stripped, so "X Series" or "X Collection" becomes "X".
            sSeriesPrefix = Replace(sSeriesPrefix, " Series", "")
            sSeriesPrefix = Replace(sSeriesPrefix, " Collection", "")

            bFSCSlidingDoor = CSSharedFunctions.CC_IsFSCSlidingDoor(oWindow)
            bFSCSlidingDoorTransom = CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oWindow)

            ' The unit model value is read so that sliding doors whose model does not contain
            ' "Wood" can be relabelled. The Contains check is case-sensitive.
            sSlidingDoorMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)

            If (bFSCSlidingDoor Or bFSCSlidingDoorTransom) _
                AndAlso Not (sSlidingDoorMaterial.Contains("Wood")) Then
                sSeriesPrefix = "Forgent"
            End If

            ' The first window seeds the prefix list. For that window the Contains test on the
            ' next check is already true, so it is not appended twice.
            If sDescAppend = "" Then
                sDescAppend = sSeriesPrefix
            End If

            ' Later prefixes are appended only when the joined text does not already contain them,
            ' so repeated series appear once.
            If sDescAppend <> "" And Not (sDescAppend.Contains(sSeriesPrefix)) Then
                sDescAppend = sDescAppend & "/" & sSeriesPrefix
            End If

            sDescriptor = oWindow.VisualIndicator
            ' The separator is added only when text already exists and the new indicator is
            ' non-empty, so blank indicators leave no stray commas.
            If sNewDesc <> "" And sDescriptor <> "" Then
                sNewDesc = sNewDesc & ", "
            End If

            If sDescriptor <> "" Then
                sNewDesc = sNewDesc & sDescriptor
            End If

        Next


        ' Worked example: prefixes "A" and "B", indicators "1" and "2", product code "PC" give
        ' "Loose A/B PC (for Unit 1, 2)".
        If sDescAppend <> "" Then
            sDescAppend = sDescAppend & " "
        End If

        If sNewDesc <> "" Then
            sNewDesc = " (for Unit " & sNewDesc & ")"
        End If

        With ComponentPartDescription
            .Desc = "Loose " & sDescAppend & SourceCommon.ProductCode & sNewDesc
            ' There is a single entry, so ID and Unique_IDs are fixed at 1.
            .ID = 1
            .Unique_IDs = 1
        End With

        DescGroup.SubDescList.add(ComponentPartDescription)
        ' Duplicates are removed before formatting, and the group is added even when no windows
        ' were found.
        DescGroup = Desc_RemoveDuplicates(SourceCommon, DescriptionClass, DescGroup)
        DescGroup = Desc_FormatGroupDescription(SourceCommon, DescriptionClass, DescGroup)
        DescGroupList.Add(DescGroup)

    End Sub

    ''' <summary>
    ''' The group lists one entry per source window, labelled with its windowset callout and its
    ''' assembly number. When the source has no windows, the group instead holds the linked window's
    ''' product code if the attribute lookup allows it.
    ''' </summary>
    Private Sub DescBuild_Product_ByCallout(ByVal SourceCommon As VSACommon, ByVal oLinkedWindow As AWindow, ByVal DescriptionClass As clsDescription, ByVal DescGroupList As List(Of clsDescriptionGroup))

        Dim DescGroup As Object = New clsDescriptionGroup(SourceCommon)
        With DescGroup
            .AddToLineItemShortDescription = True
            .FormattedGroupDescription = "Product"
            .HeaderBackEndName = "Product"
            .HeaderDisplayName = "Product"
            .LocationPrefix = "Unit"
            .Order = 10
            .RemoveDuplicates = True
            .ShowHeaderName = True
            .ShowLocationPrefix = True
            .ShowPrefixOnSingleEntry = False
        End With

        ' Must be ByCallout

        If SourceCommon.Windows.Count > 0 Then
            ' A component part kit exits before anything is added to DescGroupList.
            If DescBuild_ReturnUnitType(SourceCommon.Windows(0)) = "Component Part Kit" Then Exit Sub
            'Nothing short needed for Component Part Kit.

            Dim NonStandardCalloutList As New List(Of WindowList)
            Dim bNonStandard As Boolean
            Dim WindowSourceCommon As AWindow
            Dim CalloutWindowList As WindowList

            ' This partitions the windows into callout lists. A window already present in an
            ' earlier list is skipped, so each new list is built from the first window not yet
            ' covered, using "StandardFactoryMull".
            For Each WindowSourceCommon In SourceCommon.Windows
                bNonStandard = True
                For Each CalloutWindowList In NonStandardCalloutList
                    Dim SourceCommonAWindow As AWindow
                    For Each SourceCommonAWindow In CalloutWindowList
                        If SourceCommonAWindow Is WindowSourceCommon Then
                            bNonStandard = False
                        End If
                    Next
                Next

                If bNonStandard Then
                    NonStandardCalloutList.Add(CreateCalloutWindowList(WindowSourceCommon, "StandardFactoryMull"))
                End If

            Next WindowSourceCommon

            Dim bFound As Boolean
            Dim sWindowSetCallout As String
            Dim WindowSourceCommonCount As Integer
            Dim CalloutWindowListIndex As Integer

            ' Now we can finally go through and make our calls against this list.
            For WindowSourceCommonCount = 0 To SourceCommon.Windows.Count - 1
                CalloutWindowListIndex = 0
                bFound = False
                For Each CalloutWindowList In NonStandardCalloutList
                    CalloutWindowListIndex += 1
                    For Each SourceCommonAWindow As AWindow In CalloutWindowList
                        If SourceCommonAWindow Is SourceCommon.Windows(WindowSourceCommonCount) Then
                            bFound = True
                            Exit For
                        End If
                    Next
                    If bFound = True Then
                        Exit For
                    End If
                Next
                sWindowSetCallout = PopulateLegacyCallouts_GetWindowsetCallout(SourceCommon.Windows(WindowSourceCommonCount))
                Dim ProductDescription As Object = New clsSubDescription

                With ProductDescription
                    ' For example, a window with callout "W1" found in the second list gives "W1
                    ' (Assy 2)".
                    .Desc = sWindowSetCallout & " (Assy " & CalloutWindowListIndex & ")"
                    ' Entries are keyed by the window's visual indicator rather than a fixed 1, so
                    ' different windows stay distinct.
                    .ID = SourceCommon.Windows(WindowSourceCommonCount).VisualIndicator
                    .Unique_IDs = SourceCommon.Windows(WindowSourceCommonCount).VisualIndicator
                End With

                DescGroup.SubDescList.add(ProductDescription)

            Next
        ElseIf oLinkedWindow IsNot Nothing Then
            'If Not Unit Or CPK
            If DescBuild_ReturnAdditionalLineItem_AttrLookup(oLinkedWindow, "DescBuild_Product", SourceCommon.ProductCode) = "True" Then
                ' In the loose-part path, the only entry is the linked window's product code. When
                ' the lookup is not "True", the group is still added, but empty.
                Dim sAddChildDescriptions As String = oLinkedWindow.ProductCode

                Dim ProductDescription As Object = New clsSubDescription
                With ProductDescription
                    .Desc = sAddChildDescriptions
                    .ID = 1
                    .Unique_IDs = 1
                End With
                DescGroup.SubDescList.add(ProductDescription)
            End If
        End If
        DescGroup = Desc_RemoveDuplicates(SourceCommon, DescriptionClass, DescGroup)
        DescGroup = Desc_FormatGroupDescription(SourceCommon, DescriptionClass, DescGroup)
        DescGroupList.Add(DescGroup)

    End Sub

    ''' <summary>
    ''' The group lists each associated window with its window-group callout and a "Group i of n"
    ''' label. It stays in the short description only when some sub-assembly is non-standard or the
    ''' source is a loose part.
    ''' </summary>
    Private Sub DescBuild_ProductGroup(ByVal SourceCommon As VSACommon, ByVal oLinkedWindow As AWindow, ByVal DescriptionClass As clsDescription, ByVal DescGroupList As List(Of clsDescriptionGroup))
        'Will be using a combination of the Product Group and the Sash/Panel/Leaf.

        Dim ReferenceWindow As AWindow = Nothing

        If SourceCommon.Windows.Count > 0 Then
            If DescBuild_ReturnUnitType(SourceCommon.Windows(0)) = "Component Part Kit" Then Exit Sub
            ' The first window serves as the reference for finding the sub mull group. In the
            ' loose-part path the linked window is used instead, but only when the lookup returns
            ' "True".
            ReferenceWindow = SourceCommon.Windows(0)
        ElseIf oLinkedWindow IsNot Nothing Then
            If DescBuild_ReturnAdditionalLineItem_AttrLookup(oLinkedWindow, "DescBuild_ProductGroup", SourceCommon.ProductCode) = "True" Then
                ReferenceWindow = oLinkedWindow
            End If
        End If

        Dim DescGroup As Object = New clsDescriptionGroup(SourceCommon)
        With DescGroup
            .AddToLineItemShortDescription = True
            .FormattedGroupDescription = "Product Group"
            .HeaderBackEndName = "Product Group"
            .HeaderDisplayName = "Product Group"
            .LocationPrefix = "Unit"
            .Order = 5
            .RemoveDuplicates = True
            .ShowHeaderName = True
            .ShowLocationPrefix = True
            .ShowPrefixOnSingleEntry = False
        End With

        Dim bAddToLineItem As Boolean = False
        Dim SMG As MullHelpers.SubMullGroup = Nothing
        If ReferenceWindow IsNot Nothing Then
            ' With no reference window, SMG stays Nothing, so there are no callout lists, every
            ' label reads "Group 0 of 0", and bAddToLineItem stays False.
            SMG = GetSMGFromWindow(ReferenceWindow)
        End If
        Dim NonStandardAssociatedGroup As List(Of WindowList)
        NonStandardAssociatedGroup = New List(Of WindowList)
        If SMG IsNot Nothing Then  'populate Callout List for Add To Line Item
            Dim gWindow As AWindow
            Dim bNonStandard As Boolean
            Dim WindowSourceCommon As AWindow
            Dim CalloutWindowList As WindowList
            ' The windows are partitioned as in the product builder, but over the sub mull group's
            ' windows and using "FactoryMull".
            For Each gWindow In SMG.WIDs
                bNonStandard = True
                For Each CalloutWindowList In NonStandardAssociatedGroup
                    For Each WindowSourceCommon In CalloutWindowList
                        If WindowSourceCommon Is gWindow Then
                            bNonStandard = False
                        End If
                    Next
                Next
                If bNonStandard Then
                    NonStandardAssociatedGroup.Add(CreateCalloutWindowList(gWindow, "FactoryMull"))
                End If
                ' For a source with windows, the flag is raised when any window's FactoryMull and
                ' StandardFactoryMull list sizes differ. A loose-part source raises it whenever
                ' the group has at least one window.
                If SourceCommon.Windows.Count > 0 Then
                    Dim WindowListMull, WindowListStandardMull As WindowList
                    WindowListMull = CreateCalloutWindowList(gWindow, "FactoryMull")
                    WindowListStandardMull = CreateCalloutWindowList(gWindow, "StandardFactoryMull")
                    'If these counts vary then the sub Assemblys then the minimal addition to part of the code to Show in Short Description
                    If WindowListMull.Count <> WindowListStandardMull.Count Then
                        bAddToLineItem = True
                    End If
                Else
                    bAddToLineItem = True
                End If
            Next gWindow
        End If

        ' The listed windows are the source's own windows, or for a loose part the sub mull
        ' group's windows.
        Dim AssociatedGroup As New WindowList
        'Not by Callout for Product
        If SourceCommon.Windows.Count > 0 Then
            For Each oWindow As WeltaRia.AWindow In SourceCommon.Windows
                AssociatedGroup.Add(oWindow)
            Next

        ElseIf oLinkedWindow IsNot Nothing AndAlso DescBuild_ReturnAdditionalLineItem_AttrLookup(oLinkedWindow, "DescBuild_ProductGroup", SourceCommon.ProductCode) = "True" Then
            'By Callout for Order Item Level Loose Part (Unit)

            If SMG IsNot Nothing AndAlso SMG.WIDs.Count > 0 Then
                For Each oWindow As WeltaRia.AWindow In SMG.WIDs
                    AssociatedGroup.Add(oWindow)
                Next

            End If
        End If

        Dim bFound As Boolean
        Dim sWindowSetCallout As String
        Dim WindowSourceCommonCount As Integer
        Dim CalloutWindowListIndex As Integer

        ' The list index is found as in the product builder. A window in the second of three lists
        ' gets "(Group 2 of 3)", and a window in no list gets "(Group 3 of 3)".
        For WindowSourceCommonCount = 0 To AssociatedGroup.Count - 1
            CalloutWindowListIndex = 0
            bFound = False
            For Each CalloutWindowList As WindowList In NonStandardAssociatedGroup
                CalloutWindowListIndex += 1
                For Each SourceCommonAWindow As AWindow In CalloutWindowList
                    If SourceCommonAWindow Is AssociatedGroup(WindowSourceCommonCount) Then
                        bFound = True
                        Exit For
                    End If

                Next
                If bFound = True Then
                    Exit For
                End If
            Next

            sWindowSetCallout = PopulateLegacyCallouts_GetWindowGroupCallout(AssociatedGroup(WindowSourceCommonCount))

            Dim ProductDescription As Object = New clsSubDescription

            With ProductDescription
                .Desc = sWindowSetCallout & " (Group " & CalloutWindowListIndex & " of " & NonStandardAssociatedGroup.Count & ")"
                .ID = AssociatedGroup(WindowSourceCommonCount).VisualIndicator
                .Unique_IDs = AssociatedGroup(WindowSourceCommonCount).VisualIndicator
            End With

            DescGroup.SubDescList.add(ProductDescription)

        Next

        ' Clearing the flag keeps this group out of the short description while still adding it to
        ' DescGroupList.
        If bAddToLineItem = False Then 'If all the sub assemblys were standard windows the don't show it in the short description
            With DescGroup
                .AddToLineItemShortDescription = False
            End With

        End If

        DescGroup = Desc_RemoveDuplicates(SourceCommon, DescriptionClass, DescGroup)
        DescGroup = Desc_FormatGroupDescription(SourceCommon, DescriptionClass, DescGroup)
        DescGroupList.Add(DescGroup)
    End Sub
#End Region ' Description Builder
End Class
