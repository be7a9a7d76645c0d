' Groups the windows of a drawing or quote estimate that should be treated as one multi-wide unit,
' and supplies helpers for sizes, glass lookup, reset permission, lead times and extra data
' fields. CreateMultiWideWindowList starts from one window and grows a list by following mulls
' shared with windows of the same width, calling VerifyCommonMull for each side test. For price
' books of 8 and up it works inside a precomputed frame group read from the parent common's
' property bag; otherwise it scans the whole windowset. The lead-time functions each map question
' answers and item-master data to a lead-time code and a day count.
Imports System.Text.RegularExpressions
Imports TormeVex
Imports WeltaRia.DataAccess.Interface
Imports WeltaRia.Interface
Imports WeltaRia.Jobs
Imports WeltaRia.Jobs.Interface
Imports WeltaRia.User.Interface
Imports WeltaRia.WindowClassLibrary.CommonFunctions
Imports WeltaRia.WindowClassLibrary.CommonFunctions.SharedFunctions
Imports WeltaRia.WindowClassLibrary.CommonFunctions.WindowFunctions
Imports WeltaRia.WindowClassLibrary.CSCompositeStringStrategy
Imports WeltaRia.WindowClassLibrary.VSAConstants

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Code to handle windows being created along and extra parts when doing multi select in a Sales/Shop drawing or quote estimate."

    ''' <summary>
    ''' Returns the windows linked to oW into one multi-wide unit, in the order they appear in their
    ''' source collection. PriceModWindows collects candidates as they are found, and
    ''' MultiWideWindows is the ordered result built from it.
    ''' </summary>
    Private Shared Function CreateMultiWideWindowList(ByVal oWS As Windowset, ByVal oW As WeltaRia.Window) As WindowList
        Dim MultiWideWindows As New WindowList
        Dim PriceModWindows As New WindowList
        ' The starting window seeds the candidate list, so every later match must chain back to it
        ' through shared mulls.
        PriceModWindows.Add(oW)


        ' Once the frame-group key is present this branch always returns, so the windowset scan
        ' below is used only for lower price books or when no frame groups were stored for this
        ' common.
        If oW.LibraryObject.Quote IsNot Nothing AndAlso oW.LibraryObject.Quote.PriceBook >= 8 Then
            Dim oCommon As AVSACommon = oW.ParentCommon
            If oCommon IsNot Nothing AndAlso oCommon.PropertyBag IsNot Nothing AndAlso oCommon.PropertyBag.ContainsKey("PK235.GeneratePriceMods.FrameGroups::" & oCommon.ID.ToString) Then
                Dim allFrameGroups As FrameGroupCollection = CType(oCommon.PropertyBag.Item("PK235.GeneratePriceMods.FrameGroups::" & oCommon.ID.ToString), FrameGroupCollection)
                If allFrameGroups IsNot Nothing Then
                    For Each fg As FrameGroup In allFrameGroups
                        ' Only the first frame group that contains oW is used; the Exit For
                        ' further down stops the search after it.
                        If fg.WIDs IsNot Nothing AndAlso fg.WIDs.Contains(oW) Then
                            Dim isValid As Boolean = True
                            If CC_IsUserOnDevServer(oW) Then isValid = False
                            If isValid = True Then
                                'loops through the window list of all the units
                                'this checks that the window is not in the price window list       
                                'if it checks out, then go ahead and add it to the list
                                For i As Integer = 0 To fg.WIDs.Count - 1
                                    For Each win As AWindow In fg.WIDs
                                        If Not PriceModWindows.Contains(win) Then
                                            If CommonConstants.SinglesAreEqual(win.Width, oW.Width) Then
                                                For Each oInitWin As AWindow In PriceModWindows
                                                    ' A window qualifies when any side shares a factory
                                                    ' mull with the matching opposite side of any window
                                                    ' already collected (left to right, right to left,
                                                    ' top to bottom, bottom to top); Continue For moves
                                                    ' on to the next collected window when all four
                                                    ' tests fail.
                                                    If Not VerifyCommonMull(win.LeftMulls, oInitWin.RightMulls, "FactoryMull") Then
                                                        If VerifyCommonMull(win.RightMulls, oInitWin.LeftMulls, "FactoryMull") Then
                                                        Else
                                                            If VerifyCommonMull(win.TopMulls, oInitWin.BottomMulls, "FactoryMull") Then
                                                            Else
                                                                If VerifyCommonMull(win.BottomMulls, oInitWin.TopMulls, "FactoryMull") Then
                                                                Else
                                                                    Continue For
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                    ' Leaving the loop right after the Add keeps it from
                                                    ' going on enumerating the list it has just grown.
                                                    PriceModWindows.Add(win)
                                                    Exit For
                                                Next
                                            End If
                                        End If
                                    Next
                                Next
                                'we checks for the multi width windows of this unit that were selected and add it
                                For Each win As AWindow In fg.WIDs
                                    ' Walking fg.WIDs in the outer loop makes the result follow
                                    ' the group's own order, not the order in which windows were
                                    ' found.
                                    For Each oInitWin As AWindow In PriceModWindows
                                        If CType(win Is oInitWin, Boolean) Then
                                            MultiWideWindows.Add(oInitWin)
                                        End If
                                    Next
                                Next
                            Else
                                'for now we will add back the windows as multiwide windows
                                MultiWideWindows.AddRange(fg.WIDs)
                            End If
                            Exit For
                        End If
                    Next
                End If
                ' When oW sits in no frame group, or nothing was matched, the result falls back to
                ' oW alone.
                If MultiWideWindows.Count = 0 Then
                    'just a default sense, in case something unexpected happens
                    MultiWideWindows.Add(oW)
                End If
                Return MultiWideWindows
            End If
        End If

        ' The same repeated sweep over the whole windowset, but the mull test requires a standard
        ' factory mull, and widths must be exactly equal rather than within the tolerance used
        ' above.
        For j As Integer = 0 To oWS.Windows.Count - 1
            For Each oInitWin As AWindow In oWS.Windows
                Dim winwasadded As Boolean = False
                For jjj As Integer = 0 To PriceModWindows.Count - 1
                    ' Reference comparison, so a window counts as already added only if it is the
                    ' very same object.
                    If oInitWin Is PriceModWindows(jjj) Then
                        winwasadded = True
                        Exit For
                    End If
                Next
                If winwasadded = False AndAlso oInitWin.Width = oW.Width Then
                    For Each inPriceMod As AWindow In PriceModWindows
                        If Not VerifyCommonMull(oInitWin.LeftMulls, inPriceMod.RightMulls, "StandardFactoryMull") Then
                            If VerifyCommonMull(oInitWin.RightMulls, inPriceMod.LeftMulls, "StandardFactoryMull") Then
                            Else
                                If VerifyCommonMull(oInitWin.TopMulls, inPriceMod.BottomMulls, "StandardFactoryMull") Then
                                Else
                                    If VerifyCommonMull(oInitWin.BottomMulls, inPriceMod.TopMulls, "StandardFactoryMull") Then
                                    Else
                                        Continue For
                                    End If
                                End If
                            End If
                        End If
                        ' Safe to Add here because the loop exits at once and does not go on
                        ' enumerating PriceModWindows.
                        PriceModWindows.Add(oInitWin)
                        Exit For 'if one came back good, we are good to continue adding it
                    Next
                End If
            Next
        Next
        ' The result follows oWS.Windows order, so oW itself is returned only if it is a member of
        ' oWS.Windows.
        For Each oInitWin As AWindow In oWS.Windows
            For Each inPriceMod As AWindow In PriceModWindows
                If oInitWin Is inPriceMod Then
                    MultiWideWindows.Add(inPriceMod)
                End If
            Next
        Next
        Return MultiWideWindows
    End Function

    ''' <summary>
    ''' Returns True when the two lists share the same mull object, i.e. the two windows are joined
    ''' by it, and that mull meets strMullOption. With no match the function reaches its end without
    ''' a Return and yields the Boolean default False.
    ''' </summary>
    Private Shared Function VerifyCommonMull(ByVal oMullList1 As MullList, ByVal oMullList2 As MullList, ByVal strMullOption As String) As Boolean
        For Each MullInList1 As Mull In oMullList1
            For Each MullInList2 As Mull In oMullList2
                If MullInList1 Is MullInList2 Then
                    ' "StandardFactoryMull" is tested first because it also contains
                    ' "FactoryMull"; it requires a factory mull whose selected option is the
                    ' standard mull, so differing factory mull options still pass when the mull is
                    ' standard.
                    If strMullOption.Contains("StandardFactoryMull") Then
                        If MullInList1.MullType.ToString = "FactoryMull" Then
                            'they can be different factory mulls as long as it is a standard mull
                            If Not MullInList1.SelectedMullOption Is Nothing Then
                                If MullInList1.SelectedMullOption.BackendName = "Standard Mull" Then
                                    Return True
                                End If
                            End If
                        End If
                    Else
                        ' Plain "FactoryMull" accepts any factory mull regardless of option; any
                        ' other option string never returns True.
                        If strMullOption = "FactoryMull" Then
                            If MullInList1.MullType.ToString = "FactoryMull" Then
                                Return True
                            End If
                        End If
                    End If
                End If
            Next
        Next
    End Function

    ''' <summary>
    ''' Counts columns and rows by counting how often StartX and StartY rise to a new maximum, so
    ''' the list must be ordered with positions ascending. Example: StartX 0, 30, 0, 30 and StartY
    ''' 0, 0, 40, 40 give sNumWide = 2 and sNumHigh = 2.
    ''' </summary>
    Private Shared Sub GetNumberWideHighFromWindowList(ByVal oWList As WindowList, ByRef sNumWide As Single, ByRef sNumHigh As Single)
        sNumWide = 0
        sNumHigh = 0
        ' -999 is a sentinel below any expected coordinate, so the first window always counts once
        ' in each direction.
        Dim WidthLoc As Single = -999
        Dim HeightLoc As Single = -999
        For Each oW As Window In oWList
            If oW.StartX > WidthLoc Then
                WidthLoc = oW.StartX
                sNumWide += 1
            End If
            If oW.StartY > HeightLoc Then
                HeightLoc = oW.StartY
                sNumHigh += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Compares each window to the first within 0.0001, so the list must hold at least one window.
    ''' </summary>
    Private Shared Function ValidateAllWindowsInWindowListAreTheSameWidth(ByVal oWList As WindowList) As Boolean
        Dim WidthCompare As Single = oWList(0).Width
        For Each oW As Window In oWList
            If Math.Abs(oW.Width - WidthCompare) < 0.0001 Then
            Else
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Same check as the width version, applied to Height, with the same need for a non-empty list.
    ''' </summary>
    Private Shared Function ValidateAllWindowsInWindowListAreTheSameHeight(ByVal oWList As WindowList) As Boolean
        Dim HeightCompare As Single = oWList(0).Height
        For Each oW As Window In oWList
            If Math.Abs(oW.Height - HeightCompare) < 0.0001 Then
            Else
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' This function is used to check whether a DSHS window matches a DH size where a customer wants DSHS window to be replaced
    ''' by the DH version.
    ''' </summary>
    ''' <remarks>For speed we accepit that the rep will provide the correct basic size and we will not check matching is cascades</remarks>
    Private Shared Function CompareDHS2DH(ByVal oWindow As AWindow, ByVal strWhichCompare As String) As Boolean
        'evaluate if it is a DSHS in the first place
        If CC_IsDoubleSingleHungStudio(oWindow) Then     'DSHS OK
            'Now see if the customer as selected to match with traditional or sterling profile in the questionnaire
            Dim strProfileChoice As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
            ' Any other profile answer, or a window that is not double single hung studio, falls
            ' through to False.
            If strProfileChoice = "Match Traditional Profile" Or strProfileChoice = "Match Sterling Profile" Then
                If strWhichCompare = "Width" Then
                    ' The size is looked up in attribute table 176 by width; only the exact string
                    ' "True" counts as a match.
                    Dim strMatchROSize As String = CommonConstants.PK_LookupAttribute(oWindow, "176", CStr(oWindow.Width), "Width", "-")
                    If strMatchROSize = "True" Then
                        Return True
                    End If
                ElseIf strWhichCompare = "Height" Then
                    Dim strMatchROSize As String = CommonConstants.PK_LookupAttribute(oWindow, "176", CStr(oWindow.Height), "Height", "-")
                    If strMatchROSize = "True" Then
                        Return True
                    End If
                ElseIf strWhichCompare = "Overall" Then
                    If oWindow.Width <= 45.5 And oWindow.Height <= 80.4375 Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' This function is used to determine whether this unit is one that can have the reset function used on it
    ''' </summary>
    Private Shared Function DetermineResetAllowed(ByVal oWindow As AWindow) As Boolean
        ' All three values start empty, so a missing quote, question or data access object leaves
        ' its value empty and counts as absent in the final test.
        Dim strQuoteNumber As String = ""
        Dim strQuotationID As String = ""
        Dim strVersion As String = ""
        If oWindow.LibraryObject IsNot Nothing Then
            If oWindow.LibraryObject.Quote IsNot Nothing Then
                If oWindow.LibraryObject.Quote.QuoteNumber.ToString <> "" Then   'We are in a that already has a current quote number
                    strQuoteNumber = oWindow.LibraryObject.Quote.QuoteNumber.ToString
                End If
            End If
        End If
        If oWindow IsNot Nothing Then
            If oWindow.QuestionGroups.Item("Unit") IsNot Nothing Then
                If oWindow.QuestionGroups.Item("Unit").Questions("QuotationID") IsNot Nothing Then
                    If oWindow.QuestionGroups.Item("Unit").Questions("QuotationID").CurrentStringValue IsNot Nothing Then
                        strQuotationID = oWindow.QuestionGroups.Item("Unit").Questions("QuotationID").CurrentStringValue.ToString
                    End If
                End If
            End If
        End If
        If oWindow IsNot Nothing Then   'and retrieving the current version state
            If oWindow.DataAccess IsNot Nothing Then
                strVersion = oWindow.DataAccess.PKVersion.ToString
            End If
        End If
        ' Reset is allowed only when a quotation ID exists, the version is not -1, no quote number
        ' has been assigned yet, and the user name equals one hard-coded name.
        If strQuotationID <> "" And strVersion <> "-1" Then
            If strQuoteNumber = "" Then
                If oWindow.UserObject IsNot Nothing Then
                    If oWindow.UserObject.UserName IsNot Nothing Then
                        If oWindow.UserObject.UserName = "jdoe" Then
                            Return True
                        End If
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Finds the glass sub-unit matching a glass BOM assembly by ordinal: glass-named nodes are
    ''' counted in a fixed order (second level, then third level, then top level), and when
    ''' oAssembly is reached its running count picks that position in the list of glass sub-units.
    ''' </summary>
    Public Shared Function GetMatchingGlassforGlassAssembly(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom) As AWindow
        Dim intGlass As Int32 = 0
        For Each oMult As MultilevelBom In oWindow.MultiLevelBOM
            For Each oMult2 As MultilevelBom In oMult
                If oMult2.Name.Contains("Glass") = True Then
                    ' The count rises before the identity check, so the target's own position is
                    ' included; e.g. the first glass node in the second-level pass is number 1 and
                    ' returns the first glass sub-unit.
                    intGlass += 1
                    If oMult2 Is oAssembly Then
                        Dim xx As Integer = 0
                        For Each oGlass As AWindow In CommonConstants.FindSubUnits(oWindow, "Glass")
                            xx += 1
                            If intGlass = xx Then
                                Return oGlass
                            End If
                        Next
                    End If

                End If
            Next
        Next
        For Each oMult2 As MultilevelBom In oWindow.MultiLevelBOM
            For Each oMult3 As MultilevelBom In oMult2
                For Each oMult4 As MultilevelBom In oMult3
                    If oMult4.Name.Contains("Glass") = True Then
                        ' intGlass carries on from the previous pass, so numbering continues
                        ' across levels; with two glass nodes at level two, the first glass node
                        ' at level three is number 3 and maps to the third glass sub-unit.
                        intGlass += 1
                        If oMult4 Is oAssembly Then
                            Dim xx As Integer = 0
                            For Each oGlass As AWindow In CommonConstants.FindSubUnits(oWindow, "Glass")
                                xx += 1
                                If intGlass = xx Then
                                    Return oGlass
                                End If
                            Next
                        End If

                    End If
                Next
            Next
        Next
        For Each oMult5 As MultilevelBom In oWindow.MultiLevelBOM
            If oMult5.Name.Contains("Glass") = True Then
                ' Top-level nodes are counted last, after both deeper levels, even though they sit
                ' higher in the tree.
                intGlass += 1
                If oMult5 Is oAssembly Then
                    Dim xx As Integer = 0
                    For Each oGlass As AWindow In CommonConstants.FindSubUnits(oWindow, "Glass")
                        xx += 1
                        If intGlass = xx Then
                            Return oGlass
                        End If
                    Next
                End If

            End If
        Next
        ' Reached when oAssembly is not a glass-named node at these levels, or when fewer glass
        ' sub-units exist than its ordinal.
        Return Nothing
    End Function

    ''' <summary>
    ''' Turns a missing instruction into an empty string so callers can use the result without a
    ''' null check.
    ''' </summary>
    Public Shared Function GetInstructionValues(ByVal oInstruction As MultilevelBomInstruction) As String
        If oInstruction Is Nothing Then
            Return ""
        End If

        Return oInstruction.Value
    End Function

    ''' <summary>
    ''' This function is used to get the lead time for a part number, adding the vendor lead time when the part is not a stock part
    ''' </summary>
    Public Shared Function GetMilenixPartNumberLeadtimeValue(ByVal oWindow As AWindow) As Integer

        ' The pick-parts lead time is the base value; the vendor rule below may add to it or, for
        ' by-part-number units, clear it.
        Dim IntLeadTime As Integer = oWindow.DataAccess.GetLeadTimeCodeValue("Bradedor - Pick Parts")
        Dim strPartNumber As String
        strPartNumber = ""

        'The part number should be in either the by question mark or the Component Parts Question.
        'The component parts part number only displays when the BoM checkbox is marked
        If CC_IsByPartNumber(oWindow) Then
            If oWindow.QuestionGroups("Part") IsNot Nothing Then
                If oWindow.QuestionGroups("Part").Questions("Part Number") IsNot Nothing Then
                    If oWindow.QuestionGroups("Part").Questions("Part Number").Visible Then
                        If oWindow.QuestionGroups("Part").Questions("Part Number").CurrentStringValue <> "" Then
                            ' Only a visible, non-empty answer is taken; otherwise strPartNumber
                            ' stays empty and is still passed to the item-master lookups below.
                            strPartNumber = oWindow.QuestionGroups("Part").Questions("Part Number").CurrentStringValue
                        End If
                    End If
                End If
            End If
        Else
            If oWindow.QuestionGroups("Component Parts") IsNot Nothing Then
                If oWindow.QuestionGroups("Component Parts").Questions("Part Number") IsNot Nothing Then
                    If oWindow.QuestionGroups("Component Parts").Questions("Part Number").Visible Then
                        If oWindow.QuestionGroups("Component Parts").Questions("Part Number").CurrentStringValue <> "" Then
                            strPartNumber = oWindow.QuestionGroups("Component Parts").Questions("Part Number").CurrentStringValue
                        End If
                    End If
                End If
            End If
        End If

        'PK029.MilenixRule.062 This rule will attempt to address a number of issues where a Milenix part can show a Stock part location
        'but because of the condition or some complicated calc setup will not process an add to the Milenix BoM load. Thus our quote
        'has a lead time of Milenix Stock even though the part could appear in BoM.

        Dim StockMilenixRoute As Boolean = False
        ' The part counts as a stock route when any of its bin locations has a sub-location
        ' under a branch whose name contains "Bradedor" and whose comma-separated IntegrationID
        ' has an entry exactly equal to "WHS". A stock route keeps the pick-parts lead time.
        Dim DTL As DataTable = BOM_GetFieldsFromItemMasters(oWindow.LibraryObject, strPartNumber, New String() {"BinLocation"})
        Dim Row As DataRow
        If DTL IsNot Nothing Then
            For Each Row In DTL.Rows
                If Row IsNot Nothing Then
                    ' The bin location must be present, not DBNull and non-empty before its
                    ' sub-locations are fetched.
                    If Row("BinLocation") IsNot Nothing AndAlso Not IsDBNull(Row("BinLocation")) AndAlso Row("BinLocation").Length > 0 Then
                        Dim BOMCompleteSubLocations As DataTable = BOM_GetSubLocationsByBinLocation(oWindow.LibraryObject, Row("BinLocation").ToString)
                        For Each BOMRow As DataRow In BOMCompleteSubLocations.Rows
                            If BOMRow("ParentBranchName") IsNot Nothing AndAlso _
                                    Not IsDBNull(BOMRow("ParentBranchName")) AndAlso _
                                        BOMRow("ParentBranchName").ToString.Contains("Bradedor") AndAlso _
                                    BOMRow("IntegrationID") IsNot Nothing AndAlso _
                                        Not IsDBNull(BOMRow("IntegrationID")) AndAlso _
                                        BOMRow("IntegrationID").ToString.Length > 0 Then

                                ' Each comma-separated entry is compared whole, so an entry only
                                ' containing that text among other characters does not count.
                                Dim quotingPathLevels As String() = Split(BOMRow("IntegrationID").ToString, ",")
                                For Each Location As String In quotingPathLevels
                                    If Location = "WHS" Then
                                        StockMilenixRoute = True
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
            Next
        End If
        ' A stock route keeps the base lead time untouched and skips the vendor lookup.
        If Not (StockMilenixRoute) Then
            'One last check to see if our Vendor Part rule will get vendor leadtime
            Dim old_PLTLT As Integer = 0
            Dim vendorPartTable As DataTable = BOM_GetAllVendorPartLocationFromItemMasters(oWindow.LibraryObject, strPartNumber)
            For Each vendorRow As DataRow In vendorPartTable.Rows
                ' Keeps the largest numeric vendor lead time and skips blank or non-numeric
                ' values.
                If vendorRow("LeadTime") IsNot Nothing AndAlso Not IsDBNull(vendorRow("LeadTime")) AndAlso IsNumeric(vendorRow("LeadTime")) AndAlso vendorRow("LeadTime") > old_PLTLT Then
                    old_PLTLT = vendorRow("LeadTime")
                End If
            Next
            If old_PLTLT > 0 Then
                ' Example: a base of 5 days with vendor rows of 3 and 7 gives 5 + 7 = 12.
                IntLeadTime += old_PLTLT
            ElseIf CC_IsByPartNumber(oWindow) Then
                ' With no usable vendor lead time, a by-part-number unit gets zero while other
                ' units keep the base value.
                IntLeadTime = 0
            End If

        End If
        Return IntLeadTime
    End Function

    'PK029.MilenixRule.054 Milenix Screen LeadTime to be used by the Order Alert in all shipping combined order situations
    Public Shared Function GetScreenLeadtimeValue(ByVal oWindow As AWindow) As Integer
        Dim bIsWood As Boolean
        Dim intLeadTime As Integer
        ' Both the accessory screen answer and the component product answer are read, so a screen
        ' ordered either way selects the same lead-time code.
        Dim strScreenQuestionAnswer As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")
        bIsWood = CC_IsWoodScreen(oWindow)
        Dim strUnitScreenQuestionAnswer As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True, "")
        Dim strMilenixDescription As CSSharedFunctions.MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Screen", "", True)
        Dim intScreenVendorQuoteLeadTimeDays As Integer = 0
        If oWindow.QuestionGroups("Hardware-Accessories") IsNot Nothing Then
            If oWindow.QuestionGroups("Hardware-Accessories").Questions("Custom Scrn Mesh Milenix Vendor Quote LeadTime Days") IsNot Nothing Then
                If oWindow.QuestionGroups("Hardware-Accessories").Questions("Custom Scrn Mesh Milenix Vendor Quote LeadTime Days").Visible = True AndAlso oWindow.QuestionGroups("Hardware-Accessories").Questions("Custom Scrn Mesh Milenix Vendor Quote LeadTime Days").CurrentFloatValue > 0 Then
                    ' The float answer is converted implicitly to Integer, which rounds to the
                    ' nearest even number on a half, so 7.5 becomes 8 and 6.5 becomes 6.
                    intScreenVendorQuoteLeadTimeDays = oWindow.QuestionGroups("Hardware-Accessories").Questions("Custom Scrn Mesh Milenix Vendor Quote LeadTime Days").CurrentFloatValue
                End If
            End If

        End If
        Dim strScreenLeadtimeType As String = "Bradedor - Screen"
        ' Order matters: pleated retractable is tested before the general "Retractable" test,
        ' which would also match it.
        If strScreenQuestionAnswer.Contains("Pleated Retractable") Or strUnitScreenQuestionAnswer.Contains("Pleated Retractable") Then
            strScreenLeadtimeType = "Bradedor - Screen Pleated Retractable ADS Systems"
        ElseIf strMilenixDescription.DW_Material = "Aluminum" And Not (strScreenQuestionAnswer.Contains("Retractable") Or strUnitScreenQuestionAnswer.Contains("Retractable")) Then
            If strMilenixDescription.Finish = "Vendor Finish" Then
                strScreenLeadtimeType = "Bradedor - Screen Stock Ritescreen"
            ElseIf strMilenixDescription.ColorFinish.Contains("Anodized") Then   'PK079.Rule 151 Milenix Rule
                strScreenLeadtimeType = "Bradedor - Screen Anodized"
            ElseIf strMilenixDescription.ColorFinish.Contains("Mica") Then   'PK079.Rule 151 Milenix Rule
                strScreenLeadtimeType = "Bradedor - Screen Mica"
            Else
                strScreenLeadtimeType = "Bradedor - Screen Fluoropolymer"   'PK079.Rule 151 Milenix Rule
            End If
        ElseIf strScreenQuestionAnswer.Contains("Retractable") Or strUnitScreenQuestionAnswer.Contains("Retractable") Then
            strScreenLeadtimeType = "Bradedor - Screen Unfinished Retractable Genius"
            ' An empty finish is treated like "Unfinished", so only a named other finish picks the
            ' finished code.
            If strMilenixDescription.Finish <> "Unfinished" And strMilenixDescription.Finish <> "" Then
                strScreenLeadtimeType = "Bradedor - Screen Finished Retractable Genius"
            End If
        Else
            strScreenLeadtimeType = "Bradedor - Screen Unfinished Wrapped"
            If strMilenixDescription.Finish <> "Unfinished" And strMilenixDescription.Finish <> "" Then
                strScreenLeadtimeType = "Bradedor - Screen Finished Wrapped"
            End If
        End If

        ' Looks up the day count for the chosen code; a zero or negative result falls back to 6
        ' days.
        intLeadTime = oWindow.GetLeadTimeCodeValue(strScreenLeadtimeType)
        If intLeadTime <= 0 Then
            intLeadTime = 6
        End If
        'PK029.MILENIX RULE 054 make sure the lead time comparison is now must be to see if the
        'vendor lead time should replace the standard time 
        If intScreenVendorQuoteLeadTimeDays > intLeadTime Then
            intLeadTime = intScreenVendorQuoteLeadTimeDays
        End If
        Return intLeadTime
    End Function

    ''' <summary>
    ''' This function is used to determine current leadtime and rush leadtime for these color, finish type codes with an extrusion
    ''' </summary>
    Public Shared Function GetPaintedAluminumExtrusionVendorLeadtimeValue(ByVal oWindow As AWindow, ByVal strExteriorColor As String, ByVal strFinishType As String,
                                                                          ByVal LeadTimeType As String) As Integer

        Dim intDefaultLeadTimeDays As Integer = 0
        Dim intDefaultRushLeadTimeDays As Integer = 0
        Dim blIsExcludedCustomColor As Boolean      'these by default have a longer project time as they are custom colors
        ' Upper-casing lets the "CUSTOM" test ignore case; the lookup below turns it back to
        ' proper case, so "dark bronze" becomes "DARK BRONZE" and is looked up as "Dark Bronze".
        strExteriorColor = strExteriorColor.ToUpper   'just for the comparison
        blIsExcludedCustomColor = CommonConstants.PK_LookupAttribute(oWindow, "448", StrConv(strExteriorColor, VbStrConv.ProperCase), "-", "-") = "True"
        ' Ordinary finishes and non-custom colors get 6 days; custom, excluded or anodized get 10;
        ' what remains, a non-custom Mica 70% Fluoropolymer, gets 9. Rush time is 3 days in every
        ' case.
        If strFinishType <> "Mica 70% Fluoropolymer" And strFinishType <> "Anodized" And Not (strExteriorColor.Contains("CUSTOM")) And Not blIsExcludedCustomColor Then
            intDefaultLeadTimeDays = 6
            intDefaultRushLeadTimeDays = 3
        ElseIf strExteriorColor.Contains("CUSTOM") Or blIsExcludedCustomColor Or strFinishType = "Anodized" Then
            intDefaultLeadTimeDays = 10
            intDefaultRushLeadTimeDays = 3
        Else
            intDefaultLeadTimeDays = 9
            intDefaultRushLeadTimeDays = 3
        End If
        If LeadTimeType = "Purchased Leadtime" Then
            Return intDefaultLeadTimeDays
        ElseIf LeadTimeType = "Rush Purchased Leadtime" Then
            Return intDefaultRushLeadTimeDays
        Else
            ' Any lead-time type other than the two exact names returns 0.
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Adds the named extra field with the value, or overwrites the value when a field with that
    ''' name already exists, so repeated calls never create duplicates.
    ''' </summary>
    Public Shared Sub AddCommonExtraDataFields(ByVal Common As VSACommon, ByVal strExtraField As String, ByVal strValue As String)
        'Add the new ExtraField value? 
        If Common.ExtraFields(strExtraField) Is Nothing Then
            Common.ExtraFields.Add(New TormeVex.NameValue.clsNameValue(strExtraField, strValue))
        Else
            Common.ExtraFields(strExtraField).Value = strValue
        End If
    End Sub

#End Region

End Class 'CSSHaredFunctions
