' Maps a calculation name to a Single value for one window. Nearly every case checks that oWindow
' exists, then hands the window, often with oCommon and a fixed key string, to a helper that does
' the work. Some cases build on others by calling CustomValue again, such as the SMG aliases and
' the rough opening sizes built from box sizes. Names that no case matches go, in a fixed order,
' to regional pricing libraries that share one parameter array and report success through it. A
' case that does not return reaches the common Return 0.
Imports System.Text.RegularExpressions
Imports WeltaRia.Data
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.WindowClassLibrary
Imports WeltaRia.WorkSheets
Imports DataTable = System.Data.DataTable

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Public SharedFunction Methods"

#Region "CustomValue - Home for all Shared functions CustomValue calls"

    ''' <summary>
    ''' Looks up a calculation by name and returns its value as a Single. Most cases return only
    ''' when oWindow and any other required objects are present. Otherwise they fall out of the
    ''' Select to Return 0, so a zero can mean a real zero or a missing window, windowset, question
    ''' or lookup entry. String values from lookups are converted to Single on return.
    ''' </summary>
    Public Shared Function CustomValue(ByVal FunctionName As String, Optional ByVal oCommon As VSACommon = Nothing, Optional ByVal oWindow As Window = Nothing) As Single
        ' Receives each regional library's answer in Case Else. Every attempt overwrites it, so
        ' the only value returned is the one from the library that set the success flag.
        Dim NestedFunctionValue As Single
        ' Starting False means each lookup in Case Else begins with the success flag unset. The
        ' array takes its own copy of this Boolean value when it is built.
        Dim bOutboundCallSuccessful As Boolean = False

        ' Element 3 of this array is the success flag checked after each regional library call in
        ' Case Else. Only the array element is read afterwards, never the local
        ' bOutboundCallSuccessful. Keep the element order, because the libraries receive this same
        ' array.
        Dim oParameters() As Object = {FunctionName, oCommon, oWindow, bOutboundCallSuccessful}
        ' Names are compared as whole strings. A name that matches no case, including one with a
        ' typo or extra spaces, is handled by Case Else and may end in a regional library or in 0.
        Select Case FunctionName
#Region " Test Form Convert "
            ' The three test report cases differ only in the key string. Adding another dimension
            ' means a new case with a new key that GetMaxTestReportSize understands. oCommon is
            ' passed on as received, even when it is Nothing.
            Case "MaxTestReportBSWidth"
                If oWindow IsNot Nothing Then
                    ' The key selects which test report dimension gets its maximum.
                    Dim sKey As String = "BSWidth"
                    Return GetMaxTestReportSize(oCommon, oWindow, sKey)
                End If
            Case "MaxTestReportBSHeight"
                If oWindow IsNot Nothing Then
                    Dim sKey As String = "BSHeight"
                    Return GetMaxTestReportSize(oCommon, oWindow, sKey)
                End If
            Case "MaxTestReportDHGSH"
                If oWindow IsNot Nothing Then
                    Dim sKey As String = "DHGSH"
                    Return GetMaxTestReportSize(oCommon, oWindow, sKey)
                End If
#End Region

            ' Needs only oCommon, so it does not depend on oWindow.
            Case "WrappingPerimeterFoot"
                ' No case in this dispatcher checks oCommon for Nothing, so any such check has to
                ' happen in the helper. This case runs even when oWindow is Nothing.
                Return GetWrappingPerimeterFoot(oCommon)
#Region " MullChanges - CustomFunction calls Backlog#87 "
            Case "MultiWideCasementPrice"
                If oWindow IsNot Nothing Then
                    ' Needs the parent windowset, because pricing covers every window in the
                    ' multi-wide set.
                    If oWindow.ParentWindowset IsNot Nothing Then
                        ' Both guards must hold. With no window or no windowset the case falls
                        ' through to 0. The third argument is False on every call from this
                        ' dispatcher.
                        Return GetMultWideCasementPricing(oWindow.ParentWindowset, oWindow, False)
                    End If
                End If

#End Region


            ' The plain and SMG mull box cases share the Width and Height keys but call different
            ' helpers. The helper, not the key, decides which mull box rules apply.
            Case "CalculateMullBoxWidth"
                If oWindow IsNot Nothing Then
                    Dim sKey As String = "Width"
                    Return CalculateMullBoxSize(oCommon, oWindow, sKey)
                End If

            Case "CalculateMullBoxHeight"
                If oWindow IsNot Nothing Then
                    Dim sKey As String = "Height"
                    Return CalculateMullBoxSize(oCommon, oWindow, sKey)
                End If

            Case "CalculateSMGMullBoxWidth"
                If oWindow IsNot Nothing Then
                    Dim sKey As String = "Width"
                    Return CalculateSMGMullBoxSize(oCommon, oWindow, sKey)
                End If

            Case "CalculateSMGMullBoxHeight"
                If oWindow IsNot Nothing Then
                    Dim sKey As String = "Height"
                    Return CalculateSMGMullBoxSize(oCommon, oWindow, sKey)
                End If

                ' COMMON FUNCTION 1
            Case "CalculateNextWidth"
                ' Takes the same Width and Height keys as the mull box cases, so one helper serves
                ' both directions.
                If oWindow IsNot Nothing Then
                    Dim sKey As String = "Width"
                    Return NextLargestDHS2DHSize(oCommon, oWindow, sKey)
                End If

            Case "CalculateNextHeight"
                If oWindow IsNot Nothing Then
                    Dim sKey As String = "Height"
                    Return NextLargestDHS2DHSize(oCommon, oWindow, sKey)
                End If

                ' COMMON FUNCTION 2
            Case "CalculateScreenOSMSqFt"
                ' The screen OSM square-foot, per-foot and perimeter cases pass oCommon and
                ' oWindow unchanged to helpers that have the same names as the cases.
                If oWindow IsNot Nothing Then
                    Return CalculateScreenOSMSqFt(oCommon, oWindow)
                End If

                ' COMMON FUNCTION 3
            Case "CalculateScreenOSMPerFt"
                If oWindow IsNot Nothing Then
                    Return CalculateScreenOSMPerFt(oCommon, oWindow)
                End If

                ' COMMON FUNCTION 4
            Case "CalculateScreenOSMPerimeterFt"
                If oWindow IsNot Nothing Then
                    Return CalculateScreenOSMPerimeterFt(oCommon, oWindow)
                End If

                ' COMMON FUNCTION 5
            Case "CalculateScreenCost"
                If oWindow IsNot Nothing Then
                    ' The key picks which screen is costed: "Screen" here and "Screen2" in the
                    ' next case. oCommon is not passed to this helper.
                    Return CalculateScreenCost(oWindow, "Screen")
                End If

                ' COMMON FUNCTION 5.1
            Case "CalculateScreenCost2"
                If oWindow IsNot Nothing Then
                    Return CalculateScreenCost(oWindow, "Screen2")
                End If

                ' COMMON FUNCTION 6
            Case "CalculateRoughOpeningSQFT"
                If oWindow IsNot Nothing Then
                    ' The single-unit rough opening helpers here and below take only the window.
                    ' The overall and SMG overall variants also take oCommon.
                    Return CalculateRoughOpeningSQFT(oWindow)
                End If

                ' COMMON FUNCTION 7
            Case "CalculateRoughOpeningUI"
                If oWindow IsNot Nothing Then
                    Return CalculateRoughOpeningUI(oWindow)
                End If

                ' COMMON FUNCTION 8
            Case "CalculateRoughOpeningPerFt4Sides"
                If oWindow IsNot Nothing Then
                    Return CalculateRoughOpeningPerFt4Sides(oWindow)
                End If

                ' COMMON FUNCTION 9
            Case "CalculateOverallRoughOpeningPerFt4Sides"
                If oWindow IsNot Nothing Then
                    ' The overall variants get oCommon as well as the window. Whether they can
                    ' work with a Nothing oCommon is decided inside the helper.
                    Return CalculateOverallRoughOpeningPerFt4Sides(oCommon, oWindow)
                End If

            Case "CalculateSMGOverallRoughOpeningPerFt4Sides"
                If oWindow IsNot Nothing Then
                    ' The SMG overall variants have their own helpers rather than a flag on the
                    ' plain ones, so a change to one does not carry over to the other.
                    Return CalculateSMGOverallRoughOpeningPerFt4Sides(oCommon, oWindow)
                End If

                ' COMMON FUNCTION 10
            Case "CalculateRoughOpeningPerFt3Sides"
                If oWindow IsNot Nothing Then
                    Return CalculateRoughOpeningPerFt3Sides(oWindow)
                End If

                ' COMMON FUNCTION 11
            Case "CalculateOverallRoughOpeningPerFt3Sides"
                If oWindow IsNot Nothing Then
                    Return CalculateOverallRoughOpeningPerFt3Sides(oCommon, oWindow)
                End If

            Case "CalculateSMGOverallRoughOpeningPerFt3Sides"
                If oWindow IsNot Nothing Then
                    Return CalculateSMGOverallRoughOpeningPerFt3Sides(oCommon, oWindow)
                End If

                ' COMMON FUNCTION 12
            Case "CalculateNextLargestBoxSizePerFt3Sides"
                If oWindow IsNot Nothing Then
                    Return CalculateNextLargestBoxSizePerFt3Sides(oCommon, oWindow)
                End If

                ' COMMON FUNCTION 13
            Case "CalculateSingleBoxPerFtSL"
                If oWindow IsNot Nothing Then
                    Return CalculateSingleBoxPerFtSL(oCommon, oWindow)
                End If

                ' COMMON FUNCTION 14
            Case "CalculateOverallROPerFtDH"
                If oWindow IsNot Nothing Then
                    Return CalculateOverallROPerFtDH(oCommon, oWindow)
                End If

                ' COMMON FUNCTION 15, 18, 35, 49
            Case "CalculateNextLargestROPerFtDH2"
                If oWindow IsNot Nothing Then
                    ' Several common function numbers share this one helper, so a change to it
                    ' affects every one of those uses.
                    Return CalculateNextLargestROPerFtDH2(oCommon, oWindow)
                End If

                ' COMMON FUNCTION 16
            Case "CalculateROPerFtMDH"
                If oWindow IsNot Nothing Then
                    Return CalculateROPerFtMDH(oCommon, oWindow)
                End If

                ' COMMON FUNCTION 17, 20, 36, 52
            Case "CalculateNextLargestROPerFtMDH"
                If oWindow IsNot Nothing Then
                    Return CalculateNextLargestROPerFtMDH(oCommon, oWindow)
                End If

            Case "CalculateBoxSizePerFt"
                If oWindow IsNot Nothing Then
                    ' The per-unit box size helpers take only the window. The overall, SMG overall
                    ' and multi-wide overall helpers below also take oCommon.
                    Return CalculateBoxSizePerFt(oWindow)
                End If

            Case "CalculateBoxSizePerFt3Sides"
                If oWindow IsNot Nothing Then
                    Return CalculateBoxSizePerFt3Sides(oWindow)
                End If

            Case "CalculateOverallBoxSizePerFt"
                If oWindow IsNot Nothing Then
                    Return CalculateOverallBoxSizePerFt(oCommon, oWindow)
                End If

            Case "CalculateSMGOverallBoxSizePerFt"
                If oWindow IsNot Nothing Then
                    Return CalculateSMGOverallBoxSizePerFt(oCommon, oWindow)
                End If

            Case "CalculateOverallMultiWideBoxSizePerFt"
                If oWindow IsNot Nothing Then
                    Return CalculateOverallMultiWideBoxSizePerFt(oCommon, oWindow)
                End If

            Case "CalculateNextLargestBSPerFt"
                If oWindow IsNot Nothing Then
                    ' This is the per-unit next-largest box size per foot. The overall version in
                    ' the next case has its own helper.
                    Return CalculateNextLargestBSPerFt(oCommon, oWindow)
                End If

            Case "CalculateNextLargestOverallBSPerFt"
                If oWindow IsNot Nothing Then
                    Return CalculateNextLargestOverallBSPerFt(oCommon, oWindow)
                End If

                ' COMMON FUNCTION 29, 31, 32, 37, 41, 43, 45, 46, 48, 54, 56
            Case "CalculateMDHSashKitBoxSizePerFt"
                If oWindow IsNot Nothing Then
                    ' One helper serves every common function number listed above. The square-foot
                    ' variant below does the same for its own list.
                    Return CalculateMDHSashKitBoxSizePerFt(oWindow)
                End If

                ' COMMON FUNCTION 30, 33, 34, 38, 39, 40, 42, 44, 47, 50, 55, 57
            Case "CalculateMDHSashKitBoxSizeSqFt"
                If oWindow IsNot Nothing Then
                    Return CalculateMDHSashKitBoxSizeSqFt(oWindow)
                End If

            Case "CalculateBoxSizeSqFt"
                If oWindow IsNot Nothing Then
                    Return CalculateBoxSizeSqFt(oWindow)
                End If

            Case "CalculateBoxSizeFlkrSqFt"
                If oWindow IsNot Nothing Then
                    Return CalculateBoxSizeFlkrSqFt(oWindow)
                End If

                ' COMMON FUNCTION 58
            Case "CalculateBoxSizeWidthPerFt"
                If oWindow IsNot Nothing Then
                    Return CalculateBoxSizeWidthPerFt(oWindow)
                End If

                ' COMMON FUNCTION 59
            Case "CalculateBoxSizeHeightPerFt"
                If oWindow IsNot Nothing Then
                    Return CalculateBoxSizeHeightPerFt(oWindow)
                End If

                ' COMMON FUNCTION 60
            Case "CalculateSquareFootBoxsizeTopSash"
                If oWindow IsNot Nothing Then
                    Return CalculateSquareFootBoxsizeTopSash(oWindow)
                End If

            Case "CalculateSquareFootBoxsizeBtmSash"
                If oWindow IsNot Nothing Then
                    Return CalculateSquareFootBoxsizeTopSash(oWindow)
                End If


            Case "ReturnNumberVenting"
                If oWindow IsNot Nothing Then
                    Dim questionToRetreive As String = "Unit"
                    Dim subQuestionToRetreive As String = "Hinging"
                    ' Reads the back-end value of the Hinging answer under Unit. Every hinge read
                    ' in this dispatcher passes the same True and empty-string arguments.
                    Dim sHingeSymbol = GetQuestionCurrentBackEndValue(oWindow, questionToRetreive, subQuestionToRetreive, True, "")
                    ' An empty hinge skips both the table lookup and the sidelite override, so the
                    ' case falls through to 0.
                    If sHingeSymbol <> "" Then
                        ' Table "159" is keyed by hinge symbol, with "-" as the default. IsNumeric
                        ' rejects "-", so a missing entry returns 0. A venting sidelite forces the
                        ' value to 1, but only when a hinge symbol was found.
                        Dim HingeVenting As String = PK_LookupAttribute(oWindow, "159", sHingeSymbol, "Venting", "-")
                        ' The override runs after the lookup, so it replaces whatever the table
                        ' gave, including the "-" default.
                        If CC_IsVentingSidelite(oWindow) Then HingeVenting = "1"
                        ' Example: a table value of "2" passes this test and is returned as 2.
                        If IsNumeric(HingeVenting) Then
                            Return HingeVenting
                        End If
                    End If
                End If

            Case "ReturnNumberVentingCSMultiWide"
                ' Added to return part of the number of venting - only for multiwide CS
                If oWindow IsNot Nothing Then
                    If oWindow.ParentWindowset IsNot Nothing Then
                        ' The count is kept as a Single to match the return type. It only ever
                        ' grows in whole steps of 1.
                        Dim iVenting As Single = 0

                        ' The list is built before the pricing check. When the unit is neither
                        ' multi-wide casement nor bow/bay, the count stays 0.
                        Dim oWinList = CreateMultiWideWindowList(oWindow.ParentWindowset, oWindow)

                        ' Or, unlike OrElse, evaluates both checks every time. Both checks look at
                        ' the calling window, not at each window in the list, so either the whole
                        ' list is counted or none of it is.
                        If CC_MultiWideCasementPricing(oWindow) Or CC_IsBowBay(oWindow) Then
                            ' Each window in the list is read for its own hinging answer, so the
                            ' count covers the whole multi-wide set and not just the calling
                            ' window.
                            For Each oLocalWindow As Window In oWinList
                                Dim questionToRetreive As String = "Unit"
                                Dim subQuestionToRetreive As String = "Hinging"
                                Dim hingeSymbol = GetQuestionCurrentBackEndValue(oLocalWindow, questionToRetreive, subQuestionToRetreive, True, "")

                                ' Any hinge other than "S" counts as venting. Empty hinging counts
                                ' as neither venting nor stat, so venting plus stat can be less
                                ' than the number of windows in the list.
                                If hingeSymbol <> "S" And hingeSymbol <> "" Then
                                    ' Example: hinges "L", "S" and "R" give a venting count of 2.
                                    iVenting += 1
                                End If

                            Next

                        End If

                        ' The count is returned even when it is 0. Once a windowset exists, this
                        ' case never reaches the final Return 0.
                        Return iVenting
                    End If
                End If

            Case "ReturnNumberStat"
                If oWindow IsNot Nothing Then
                    Dim questionToRetreive As String = "Unit"
                    Dim subQuestionToRetreive As String = "Hinging"
                    Dim sHingeSymbol = GetQuestionCurrentBackEndValue(oWindow, questionToRetreive, subQuestionToRetreive, True, "")
                    If sHingeSymbol <> "" Then
                        ' Same table and hinge key as the venting case, reading the "Stat" column.
                        ' Left and Right below read their own columns. None of these has the
                        ' sidelite override.
                        Dim HingeStat As String = PK_LookupAttribute(oWindow, "159", sHingeSymbol, "Stat", "-")
                        ' As in the venting case, a non-numeric value falls through to 0. A
                        ' returned 0 therefore cannot tell a missing table entry from a real zero.
                        If IsNumeric(HingeStat) Then
                            Return HingeStat
                        End If
                    End If
                End If

            Case "ReturnNumberStatCSMultiWide"
                ' Added to return part of the number of Stat - only for multiwide CS

                If oWindow IsNot Nothing Then
                    If oWindow.ParentWindowset IsNot Nothing Then
                        Dim iStat As Single = 0

                        ' Uses the same list builder as the venting count, so both counts cover
                        ' the same windows.
                        Dim oWinList = CreateMultiWideWindowList(oWindow.ParentWindowset, oWindow)

                        ' Uses the same qualifying test as the venting count, evaluated on the
                        ' calling window.
                        If CC_MultiWideCasementPricing(oWindow) Or CC_IsBowBay(oWindow) Then
                            For Each oLocalWindow As Window In oWinList
                                Dim questionToRetreive As String = "Unit"
                                Dim subQuestionToRetreive As String = "Hinging"
                                Dim hingeSymbol = GetQuestionCurrentBackEndValue(oLocalWindow, questionToRetreive, subQuestionToRetreive, True, "")

                                ' Only "S" counts as stat, matching the exclusion in the venting
                                ' count above.
                                If hingeSymbol = "S" Then
                                    ' Example: hinges "L", "S" and "S" give a stat count of 2. The
                                    ' venting count for the same list is 1.
                                    iStat += 1
                                End If

                            Next

                        End If

                        Return iStat
                    End If
                End If

            Case "ReturnNumberLeft"
                If oWindow IsNot Nothing Then
                    Dim questionToRetreive As String = "Unit"
                    Dim subQuestionToRetreive As String = "Hinging"
                    Dim sHingeSymbol = GetQuestionCurrentBackEndValue(oWindow, questionToRetreive, subQuestionToRetreive, True, "")
                    If sHingeSymbol <> "" Then
                        ' Reads the "Left" column for the same hinge key. With no hinge symbol or
                        ' a non-numeric value, the case falls through to 0.
                        Dim HingeLeft As String = PK_LookupAttribute(oWindow, "159", sHingeSymbol, "Left", "-")
                        If IsNumeric(HingeLeft) Then
                            Return HingeLeft
                        End If
                    End If
                End If

            Case "ReturnNumberRight"
                If oWindow IsNot Nothing Then
                    Dim questionToRetreive As String = "Unit"
                    Dim subQuestionToRetreive As String = "Hinging"
                    Dim sHingeSymbol = GetQuestionCurrentBackEndValue(oWindow, questionToRetreive, subQuestionToRetreive, True, "")
                    If sHingeSymbol <> "" Then
                        ' The "Right" counterpart of the case above, with the same fall-through to
                        ' 0.
                        Dim HingeRight As String = PK_LookupAttribute(oWindow, "159", sHingeSymbol, "Right", "-")
                        If IsNumeric(HingeRight) Then
                            Return HingeRight
                        End If
                    End If
                End If

            Case "ReturnNumberPanels"
                ' AndAlso stops before ParentWindowset is read when there is no window.
                If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
                    ' The layout question is looked up by name on the windowset. When it is
                    ' missing, the case falls through to 0.
                    If oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                        ' CurrentFloatValue is held in a String here and converted back to Single
                        ' on return.
                        Dim sNumberOfPanels As String = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                        Return sNumberOfPanels
                    End If
                End If
                ' ADDCD 377
                ' OSW Screen change.  New function to calculate Width.
            Case "ReturnScreenOSMW"
                If oWindow IsNot Nothing Then
                    ' Every screen OSM case hands a key to CalculateScreenOSM. Keys such as "Left
                    ' Width", "XBar" and "Head Offset" must match what that helper expects, since
                    ' only it interprets them.
                    Return CalculateScreenOSM(oWindow, "Width")
                End If
            Case "ReturnFDLeftScreenOSMW"
                If oWindow IsNot Nothing Then
                    Return CalculateScreenOSM(oWindow, "Left Width")
                End If
            Case "ReturnFDRightScreenOSMW"
                If oWindow IsNot Nothing Then
                    Return CalculateScreenOSM(oWindow, "Right Width")
                End If
            Case "ReturnSlidingScreenOSMW"
                If oWindow IsNot Nothing Then
                    Return CalculateScreenOSM(oWindow, "Sliding Screen Width")
                End If
            Case "ReturnSwingingScreenOSMW"
                If oWindow IsNot Nothing Then
                    Return CalculateScreenOSM(oWindow, "Swinging Screen Width")
                End If
            Case "ReturnSwingingScreenOSMH"
                If oWindow IsNot Nothing Then
                    ' Height has its own swinging-screen key. Among these cases, the sliding
                    ' screen has only a width key.
                    Return CalculateScreenOSM(oWindow, "Swinging Screen Height")
                End If
            Case "ReturnScreenOSMH"
                If oWindow IsNot Nothing Then
                    Return CalculateScreenOSM(oWindow, "Height")
                End If
            Case "ReturnScreenXBar"
                ' ADDCD 1451
                If oWindow IsNot Nothing Then
                    Return CalculateScreenOSM(oWindow, "XBar")
                End If
            Case "ReturnScreenHeadOffset"
                ' ADDCD 3689
                If oWindow IsNot Nothing Then
                    Return CalculateScreenOSM(oWindow, "Head Offset")
                End If
            Case "ReturnFDLeftPocketOffset"
                ' ADDCD 3689
                If oWindow IsNot Nothing Then
                    ' The pocket offset cases use a separate helper, keyed by "Left" or "Right".
                    Return CalculatePocketScreenOffset(oWindow, "Left")
                End If
            Case "ReturnFDRightPocketOffset"
                ' ADDCD 3689
                If oWindow IsNot Nothing Then
                    Return CalculatePocketScreenOffset(oWindow, "Right")
                End If
            Case "ReturnNumberOfLocks"
                If oWindow IsNot Nothing Then
                    ' The lock count comes straight from NumberOfLocks, with no key.
                    Return NumberOfLocks(oWindow)
                End If
            Case "ReturnLeftAmt"
                If oWindow IsNot Nothing Then
                    ' AmountLeftRightStat is keyed by "Left", "Right", "Stat" or "Active", one key
                    ' per case.
                    Return AmountLeftRightStat(oWindow, "Left")
                End If
            Case "ReturnRightAmt"
                If oWindow IsNot Nothing Then
                    Return AmountLeftRightStat(oWindow, "Right")
                End If
            Case "ReturnStatAmt"
                If oWindow IsNot Nothing Then
                    Return AmountLeftRightStat(oWindow, "Stat")
                End If
            Case "ReturnActiveAmt"
                If oWindow IsNot Nothing Then
                    Return AmountLeftRightStat(oWindow, "Active")
                End If
                ' ADDCD 149
                ' ADDCD 95
            Case "ReturnSashKitBS2SOWidthOffset"
                If oWindow IsNot Nothing Then
                    Dim sUnitType As String = ""
                    ' The empty start value is overwritten at once by the Model answer, which
                    ' alone decides the offset below.
                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                    ' Only "Magnum" gets 2.125. Every other model, including an empty answer, gets
                    ' 1.5.
                    If sUnitType <> "Magnum" Then
                        ' Only this exact model string changes the width offset. The height offset
                        ' case below has three tiers.
                        Return 1.5
                    Else
                        Return 2.125
                    End If
                End If

            Case "ReturnSashKitBS2SOHeightOffset"
                If oWindow IsNot Nothing Then
                    Dim sUnitType As String = ""
                    ' Model is read again in each offset case. The two cases share no result.
                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                    ' There are three tiers: Sterling and XL Sterling get 2.34375, Magnum gets
                    ' 3.1875, and any other model, including an empty answer, gets 2.4375.
                    If sUnitType <> "Magnum" And sUnitType <> "Sterling" And sUnitType <> "XL Sterling" Then
                        Return 2.4375
                    Else
                        ' Reached only for the three named models. A model that fails the test
                        ' below can only be the one that gets 3.1875.
                        If sUnitType = "Sterling" Or sUnitType = "XL Sterling" Then
                            Return 2.34375
                        Else
                            Return 3.1875
                        End If
                    End If
                End If

                ' Return inches for SashKit Bevel Customization for Flat/Radius only.  Trapezoid/Arch/Octagon is not handled.
            Case "ReturnSashKitCustomBevelDifference"
                If oWindow IsNot Nothing Then
                    ' Returned as 0 from this case itself, not through the final Return 0, when
                    ' the unit is not a sash kit or has no Bottom Bevel dimension.
                    Dim dOSSKDTOP As Single = 0
                    ' Returns 0 unless the unit is a sash kit with a "Bottom Bevel" dimension.
                    If CC_IsSashKit(oWindow) Then
                        ' The dimension is looked up by name in the window's Dimensions
                        ' collection. A missing name skips the lookup and leaves 0.
                        Dim oDimension As Dimension = oWindow.Dimensions("Bottom Bevel")
                        If oDimension IsNot Nothing Then
                            Dim dANSBEV As Single = oDimension.Value
                            ' The "-" start value is always replaced by one of the two model keys
                            ' before the lookup runs.
                            Dim bstrModel As String = "-"
                            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                            ' Every model other than "Magnum" is looked up under the
                            ' "Trad/Sterling" key.
                            If sUnitType = "Magnum" Then
                                bstrModel = "Magnum"
                            Else
                                bstrModel = "Trad/Sterling"
                            End If
                            Dim eLookupResult As PricingReturnCodes
                            ' Table "19" is keyed by the bevel value. The returned fraction string
                            ' is converted with Frac2Num.
                            dOSSKDTOP = Frac2Num(oWindow.DataAccess.LookupDimAttr(bstrModel, "19", dANSBEV, 0, eLookupResult))
                        End If
                    End If
                    Return dOSSKDTOP
                End If

            Case "ReturnPocketWindowBS2BSHeightOffset"
                If oWindow IsNot Nothing Then
                    ' Returns the same constant for every window. Only a missing window gives 0.
                    Return 0.46875
                End If

            Case "GetOverallBSWidth"
                If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
                    ' A window with no parent is its own top level, so the loop below may not run
                    ' at all.
                    Dim oTopLevelWindow = oWindow
                    ' Walks up to the outermost window, because the overall dimensions are read
                    ' from that window's wrapping. If the "Overall Dimensions" group or the
                    ' question is missing, the case falls through to 0.
                    While (oTopLevelWindow.ParentWindow IsNot Nothing)
                        oTopLevelWindow = oTopLevelWindow.ParentWindow
                    End While

                    ' The wrapping is taken from the top-level window, not from the window passed
                    ' in.
                    Dim oWrapping As AVSAWrapping = oTopLevelWindow.ParentWrapping

                    Dim oQG As QuestionGroup = oWrapping.QuestionGroups("Overall Dimensions")

                    ' Starts at 0 but is returned only after it is set from the question. A
                    ' missing group or question still ends at the final Return 0.
                    Dim dOverallBSWidth As Single = 0
                    If oQG IsNot Nothing Then
                        If oQG.Questions("Overall Frame Width") IsNot Nothing Then
                            ' The float value of the answer is returned as it is, with no offsets
                            ' added.
                            dOverallBSWidth = oQG.Questions("Overall Frame Width").CurrentFloatValue
                            Return dOverallBSWidth
                        End If
                    End If
                End If
            ' oWindow is passed on as received, including Nothing. The called case applies its own
            ' guards.
            Case "GetSMGOverallBSWidth"
                ' The SMG variants of the overall sizes return exactly what the plain variants
                ' return.
                Return CustomValue("GetOverallBSWidth", oCommon, oWindow)
            Case "GetOverallBSHeight"
                ' Same walk and lookup as the width case, reading "Overall Frame Height" instead.
                If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
                    Dim oTopLevelWindow = oWindow
                    While (oTopLevelWindow.ParentWindow IsNot Nothing)
                        oTopLevelWindow = oTopLevelWindow.ParentWindow
                    End While

                    Dim oWrapping As AVSAWrapping = oTopLevelWindow.ParentWrapping

                    Dim oQG As QuestionGroup = oWrapping.QuestionGroups("Overall Dimensions")

                    Dim dOverallBSHeight As Single = 0
                    If oQG IsNot Nothing Then
                        If oQG.Questions("Overall Frame Height") IsNot Nothing Then
                            dOverallBSHeight = oQG.Questions("Overall Frame Height").CurrentFloatValue
                            Return dOverallBSHeight
                        End If
                    End If
                End If
            Case "GetSMGOverallBSHeight"
                Return CustomValue("GetOverallBSHeight", oCommon, oWindow)
            Case "GetOverallROWidth"
                If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
                    ' Same walk as the frame size cases, reading the rough opening width question.
                    Dim oTopLevelWindow = oWindow
                    While (oTopLevelWindow.ParentWindow IsNot Nothing)
                        oTopLevelWindow = oTopLevelWindow.ParentWindow
                    End While

                    Dim oWrapping As AVSAWrapping = oTopLevelWindow.ParentWrapping

                    Dim oQG As QuestionGroup = oWrapping.QuestionGroups("Overall Dimensions")

                    Dim dOverallROWidth As Single = 0
                    If oQG IsNot Nothing Then
                        If oQG.Questions("Overall Rough Opening Width") IsNot Nothing Then
                            dOverallROWidth = oQG.Questions("Overall Rough Opening Width").CurrentFloatValue
                            Return dOverallROWidth
                        End If
                    End If
                End If

            Case "GetSMGOverallROWidth"
                Return CustomValue("GetOverallROWidth", oCommon, oWindow)
            Case "GetOverallROHeight"
                If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
                    Dim oTopLevelWindow = oWindow
                    While (oTopLevelWindow.ParentWindow IsNot Nothing)
                        oTopLevelWindow = oTopLevelWindow.ParentWindow
                    End While

                    Dim oWrapping As AVSAWrapping = oTopLevelWindow.ParentWrapping

                    Dim oQG As QuestionGroup = oWrapping.QuestionGroups("Overall Dimensions")

                    Dim dOverallROHeight As Single = 0
                    If oQG IsNot Nothing Then
                        If oQG.Questions("Overall Rough Opening Height") IsNot Nothing Then
                            dOverallROHeight = oQG.Questions("Overall Rough Opening Height").CurrentFloatValue
                            Return dOverallROHeight
                        End If
                    End If
                End If
            Case "GetSMGOverallROHeight"
                Return CustomValue("GetOverallROHeight", oCommon, oWindow)
            Case "GetSMGOverallUDWidth"
                If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
                    ' Reaches the wrapping through the windowset parent instead of walking
                    ' ParentWindow. It returns 0 when there is no wrapping.
                    Dim oWrapping As AVSAWrapping = GetParentWindow(oWindow, SubUnitTypes.Windowset).ParentWrapping
                    ' Unlike the frame and rough opening cases, this one checks the wrapping for
                    ' Nothing and returns 0 without one.
                    If oWrapping IsNot Nothing Then
                        Dim oQG As QuestionGroup = oWrapping.QuestionGroups("Overall Dimensions")

                        Dim dOverallUnitDimensionWidth As Single = 0
                        If oQG IsNot Nothing Then
                            If oQG.Questions("Overall Unit Dimension Width") IsNot Nothing Then
                                dOverallUnitDimensionWidth = oQG.Questions("Overall Unit Dimension Width").CurrentFloatValue
                                Return dOverallUnitDimensionWidth
                            End If
                        End If
                    End If
                End If
            Case "GetSMGOverallUDHeight"
                ' Same path as the width case, reading "Overall Unit Dimension Height".
                If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
                    Dim oWrapping As AVSAWrapping = GetParentWindow(oWindow, SubUnitTypes.Windowset).ParentWrapping
                    If oWrapping IsNot Nothing Then
                        Dim oQG As QuestionGroup = oWrapping.QuestionGroups("Overall Dimensions")

                        Dim dOverallUnitDimensionHeight As Single = 0
                        If oQG IsNot Nothing Then
                            If oQG.Questions("Overall Unit Dimension Height") IsNot Nothing Then
                                dOverallUnitDimensionHeight = oQG.Questions("Overall Unit Dimension Height").CurrentFloatValue
                                Return dOverallUnitDimensionHeight
                            End If
                        End If
                    End If
                End If
            Case "GetNextLargestBSWidth"
                If oWindow IsNot Nothing Then
                    ' Elements 2 and 3 are read back as the next-largest box width and height.
                    ' Elements 4 and 5 are indexed as arrays of glass sizes. Each of these cases
                    ' makes the full call again and does not share a result with the others.
                    Dim aParams() As Object = {oWindow, "", 0.0F, 0.0F, Nothing, Nothing}
                    ' Results come back only through aParams, since the call's own return value is
                    ' not used. The number and the two names select the class and method to run.
                    oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetNextLargerSizeInformation", aParams)

                    ' Elements 2 and 3 start as 0.0F. If the library leaves them untouched, the
                    ' first branch returns 0.
                    If aParams(2) IsNot Nothing Then
                        Return aParams(2)
                    Else
                        Return 0
                    End If
                End If
            Case "GetNextLargestBSHeight"
                If oWindow IsNot Nothing Then
                    Dim aParams() As Object = {oWindow, "", 0.0F, 0.0F, Nothing, Nothing}
                    ' This is a second full library call, separate from the width case, because
                    ' nothing is kept between cases.
                    oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetNextLargerSizeInformation", aParams)

                    ' Element 3 is the height slot, the counterpart of element 2 for width.
                    If aParams(3) IsNot Nothing Then
                        Return aParams(3)
                    Else
                        Return 0
                    End If
                End If
            Case "GetBoxSizeWidth"
                If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
                    ' Reads the window's own size but still requires a parent windowset. Without
                    ' one it returns 0.
                    Dim dWidth As Single = 0
                    ' Width is the window's own box size. The rough opening cases below use it as
                    ' their base.
                    dWidth = oWindow.Width
                    Return dWidth
                End If
            Case "GetBoxSizeHeight"
                ' Height counterpart of GetBoxSizeWidth, with the same windowset requirement.
                If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
                    Dim dHeight As Single = 0
                    dHeight = oWindow.Height
                    Return dHeight
                End If
            Case "GetRoughOpeningWidth"
                If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
                    ' Gets the box width through the dispatcher, so the same guards apply a second
                    ' time.
                    Dim dCurrentROW As Single = CustomValue("GetBoxSizeWidth", oCommon, oWindow)
                    Dim oOffsets As OffsetSettings
                    ' OffsetSettings carries the side, top and bottom offsets that this case and
                    ' the height case read.
                    oOffsets = oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsetsWindow", {oWindow.ParentWindowset, TipToTipTypes.RoughOpening, oWindow})
                    ' The rough opening width is the box width plus the RO-to-box offsets on both
                    ' sides, taken for this window. Example: 35.5 + 0.75 + 0.75 = 37.
                    dCurrentROW = dCurrentROW + oOffsets.LeftSideOffset + oOffsets.RightSideOffset
                    Return dCurrentROW
                End If
            Case "GetRoughOpeningHeight"
                If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
                    Dim dCurrentROH As Single = CustomValue("GetBoxSizeHeight", oCommon, oWindow)
                    Dim oOffsets As OffsetSettings
                    ' Same offsets call as the width case. Only the top and bottom values are used
                    ' here.
                    oOffsets = oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsetsWindow", {oWindow.ParentWindowset, TipToTipTypes.RoughOpening, oWindow})
                    ' Same rule for height: the box height plus the top and bottom offsets.
                    dCurrentROH = dCurrentROH + oOffsets.TopOffset + oOffsets.BottomOffset
                    Return dCurrentROH
                End If
            Case "GetNextLargestROWidth"
                If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
                    ' The next-largest box width comes through the dispatcher, which makes its own
                    ' fresh GetNextLargerSizeInformation call.
                    Dim dNextCurrentROW As Single = CustomValue("GetNextLargestBSWidth", oCommon, oWindow)
                    Dim oOffsets As OffsetSettings
                    ' The next-largest cases get their offsets from GetTipToTipOffsets on the
                    ' windowset without passing the window. The current-size cases above pass the
                    ' window.
                    oOffsets = oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsets", {oWindow.ParentWindowset, TipToTipTypes.RoughOpening})
                    ' Example: a next-largest width of 36 with offsets of 0.75 on each side gives
                    ' 37.5.
                    dNextCurrentROW = dNextCurrentROW + oOffsets.LeftSideOffset + oOffsets.RightSideOffset
                    Return dNextCurrentROW
                End If
            Case "GetNextLargestROHeight"
                If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
                    Dim dNextCurrentROH As Single = CustomValue("GetNextLargestBSHeight", oCommon, oWindow)
                    Dim oOffsets As OffsetSettings
                    ' Uses the windowset-level offsets call, as the width case above does.
                    oOffsets = oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsets", {oWindow.ParentWindowset, TipToTipTypes.RoughOpening})
                    dNextCurrentROH = dNextCurrentROH + oOffsets.TopOffset + oOffsets.BottomOffset
                    Return dNextCurrentROH
                End If
            Case "GetNextLargestOverallROWidth"
                If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
                    ' Unlike the single-unit case, this one multiplies by the number of units
                    ' across.
                    Dim dNextCurrentROW As Single = CustomValue("GetNextLargestBSWidth", oCommon, oWindow)
                    Dim iNumberWide As Single = 1
                    If oWindow.ParentWindowset.LayoutQuestions("Number Wide") IsNot Nothing Then iNumberWide = oWindow.ParentWindowset.LayoutQuestions("Number Wide").CurrentFloatValue
                    Dim oOffsets As OffsetSettings
                    oOffsets = oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsets", {oWindow.ParentWindowset, TipToTipTypes.RoughOpening})
                    ' Offsets are added once for the whole row, not once per unit. Example: 30 × 3
                    ' + 0.5 + 0.5 = 91. Number Wide stays 1 when the question is absent.
                    dNextCurrentROW = dNextCurrentROW * iNumberWide + oOffsets.LeftSideOffset + oOffsets.RightSideOffset
                    ' Example without the question: a next-largest width of 30 with offsets of 0.5
                    ' gives 31.
                    Return dNextCurrentROW
                End If
            Case "GetNextLargestOverallROHeight"
                If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
                    Dim dNextCurrentROH As Single = CustomValue("GetNextLargestBSHeight", oCommon, oWindow)
                    Dim iNumberHigh As Single = 1
                    If oWindow.ParentWindowset.LayoutQuestions("Number High") IsNot Nothing Then iNumberHigh = oWindow.ParentWindowset.LayoutQuestions("Number High").CurrentFloatValue
                    Dim oOffsets As OffsetSettings
                    oOffsets = oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsets", {oWindow.ParentWindowset, TipToTipTypes.RoughOpening})
                    ' Same rule for height: the unit height times Number High, which defaults to
                    ' 1, plus the top and bottom offsets once.
                    dNextCurrentROH = dNextCurrentROH * iNumberHigh + oOffsets.TopOffset + oOffsets.BottomOffset
                    ' Example: a next-largest height of 40, Number High 2 and offsets of 1 at top
                    ' and bottom give 82.
                    Return dNextCurrentROH
                End If
            Case "GetNextLargestGSWidth"
                If oWindow IsNot Nothing Then
                    ' Elements 4 and 5 start as Nothing and are filled by the library. Indexing
                    ' into them on Object is resolved at run time.
                    Dim aParams() As Object = {oWindow, "", 0.0F, 0.0F, Nothing, Nothing}
                    oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetNextLargerSizeInformation", aParams)

                    ' Reads element 0 of array 4, the same element GetNextLargestTopGSWidth reads,
                    ' so both names return the same value.
                    If aParams(4)(0) IsNot Nothing Then
                        Return aParams(4)(0)
                    Else
                        Return 0
                    End If
                End If
            Case "GetNextLargestGSHeight"
                If oWindow IsNot Nothing Then
                    ' Another independent library call. The glass height comes from element 5.
                    Dim aParams() As Object = {oWindow, "", 0.0F, 0.0F, Nothing, Nothing}
                    oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetNextLargerSizeInformation", aParams)

                    ' Reads element 0 of array 5, the same element GetNextLargestTopGSHeight
                    ' reads.
                    If aParams(5)(0) IsNot Nothing Then
                        Return aParams(5)(0)
                    Else
                        Return 0
                    End If
                End If
            Case "GetNextLargestTopGSWidth"
                If oWindow IsNot Nothing Then
                    Dim aParams() As Object = {oWindow, "", 0.0F, 0.0F, Nothing, Nothing}
                    oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetNextLargerSizeInformation", aParams)

                    If aParams(4)(0) IsNot Nothing Then
                        Return aParams(4)(0)
                    Else
                        Return 0
                    End If
                End If
            Case "GetNextLargestTopGSHeight"
                If oWindow IsNot Nothing Then
                    Dim aParams() As Object = {oWindow, "", 0.0F, 0.0F, Nothing, Nothing}
                    oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetNextLargerSizeInformation", aParams)

                    If aParams(5)(0) IsNot Nothing Then
                        Return aParams(5)(0)
                    Else
                        Return 0
                    End If
                End If
            Case "GetNextLargestBottomGSWidth"
                If oWindow IsNot Nothing Then
                    Dim aParams() As Object = {oWindow, "", 0.0F, 0.0F, Nothing, Nothing}
                    oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetNextLargerSizeInformation", aParams)

                    ' The bottom glass sizes are read from element 1 of arrays 4 and 5, where the
                    ' top sizes use element 0.
                    If aParams(4)(1) IsNot Nothing Then
                        Return aParams(4)(1)
                    Else
                        Return 0
                    End If
                End If
            Case "GetNextLargestBottomGSHeight"
                If oWindow IsNot Nothing Then
                    Dim aParams() As Object = {oWindow, "", 0.0F, 0.0F, Nothing, Nothing}
                    oWindow.LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetNextLargerSizeInformation", aParams)

                    ' Bottom glass height, taken from element 1 of the height array.
                    If aParams(5)(1) IsNot Nothing Then
                        Return aParams(5)(1)
                    Else
                        Return 0
                    End If
                End If
            Case "CalculateTopSashOSMWidth"
                If oWindow IsNot Nothing Then
                    ' Every sash OSM case sends a descriptive key to CalculateSashOSM. The key
                    ' names the sash and the direction, and only that helper interprets it.
                    Return CalculateSashOSM(oWindow, "Top Sash OSM Width")
                End If
            Case "CalculateTopSashOSMHeight"
                If oWindow IsNot Nothing Then
                    Return CalculateSashOSM(oWindow, "Top Sash OSM Height")
                End If
            Case "CalculateBottomSashOSMWidth"
                If oWindow IsNot Nothing Then
                    Return CalculateSashOSM(oWindow, "Bottom Sash OSM Width")
                End If
            Case "CalculateBottomSashOSMHeight"
                If oWindow IsNot Nothing Then
                    Return CalculateSashOSM(oWindow, "Bottom Sash OSM Height")
                End If
            Case "CalculateFlankerSashOSMWidth"
                If oWindow IsNot Nothing Then
                    Return CalculateSashOSM(oWindow, "Flanker Sash OSM Width")
                End If
            Case "CalculateFlankerSashOSMHeight"
                If oWindow IsNot Nothing Then
                    Return CalculateSashOSM(oWindow, "Flanker Sash OSM Height")
                End If

            Case "CalculateLeftSashOSMWidth"
                If oWindow IsNot Nothing Then
                    Return CalculateSashOSM(oWindow, "Left Sash OSM Width")
                End If
            Case "CalculateRightSashOSMWidth"
                If oWindow IsNot Nothing Then
                    Return CalculateSashOSM(oWindow, "Right Sash OSM Width")
                End If

            Case "CalculateCenterSashOSMWidth"
                If oWindow IsNot Nothing Then
                    Return CalculateSashOSM(oWindow, "Center Sash OSM Width")
                End If
            Case "CalculateCenterSashOSMHeight"
                If oWindow IsNot Nothing Then
                    Return CalculateSashOSM(oWindow, "Center Sash OSM Height")
                End If
            Case "CalculateSashOSMWidth"
                If oWindow IsNot Nothing Then
                    Return CalculateSashOSM(oWindow, "Sash OSM Width")
                End If
            Case "CalculateSashOSMHeight"
                If oWindow IsNot Nothing Then
                    Return CalculateSashOSM(oWindow, "Sash OSM Height")
                End If

            Case "CalculateGlassWeight"
                If oWindow IsNot Nothing Then
                    ' Whole-glass weight uses its own helper, while the hung sash weights below
                    ' share one helper keyed by name.
                    Return CalculateGlassWeight(oWindow)
                End If

            Case "CalculateTopSashWeight"
                If oWindow IsNot Nothing Then
                    ' The key names the sash, so top and bottom weights reach the same helper.
                    Return CalculateHungSashWeights(oWindow, "Top Sash Weight")
                End If

            Case "CalculateBottomSashWeight"
                If oWindow IsNot Nothing Then
                    Return CalculateHungSashWeights(oWindow, "Bottom Sash Weight")
                End If

            Case "CalculateGlassWeight_4500Series"
                If oWindow IsNot Nothing Then
                    ' The 4500 series glass weight goes through the hung sash weight helper, not
                    ' through CalculateGlassWeight.
                    Return CalculateHungSashWeights(oWindow, "Glass Weight 4500 Series")
                End If

            Case "GetGeometricAngleA"
                If oWindow IsNot Nothing Then
                    ' The key passed matches the case name, so the angle helper can tell angle A
                    ' from angle B.
                    Return CalculateGeometricAngles(oWindow, "GetGeometricAngleA")
                End If

            Case "GetGeometricAngleB"
                If oWindow IsNot Nothing Then
                    Return CalculateGeometricAngles(oWindow, "GetGeometricAngleB")
                End If

            Case "GetRadiusArcLength"
                If oWindow IsNot Nothing Then
                    ' Passes its own name as the key, as the angle cases do.
                    Return GetRadiusArcLength(oWindow, "GetRadiusArcLength")
                End If

            Case "ReturnManawaDripCapLengthPerUnit"
                ' Declared outside the window check, so a missing window returns 0 from this case
                ' itself rather than from the final Return 0.
                Dim returnValue As Single = 0
                If Not oWindow Is Nothing Then
                    Dim parentunit As Window = Nothing
                    ' Starts from the window passed in and moves up one parent at a time.
                    parentunit = oWindow
                    ' Walks to the outermost window before the drip cap check. returnValue starts
                    ' at 0 and is returned as it stands after the call.
                    Do While Not parentunit.ParentWindow Is Nothing
                        parentunit = parentunit.ParentWindow
                    Loop
                    ' Nothing in this case sets returnValue except whatever the drip cap helper
                    ' does with its second argument.
                    Call IsManawaUnitWithDrapCap(parentunit, returnValue)
                End If
                Return returnValue

            ' FunctionName itself tells the callee whether to count the top or the bottom sash.
            Case "ReturnBalanceCoilCount_TopSash", "ReturnBalanceCoilCount_BottomSash"
                If oWindow IsNot Nothing Then
                    ' FunctionName goes through unchanged, so renaming either case would also
                    ' change what the helper receives.
                    Return CalculateBalanceCoilCount(oWindow, FunctionName)
                End If
            Case "ReturnMultiSlideDoor_NumberOfLeftPanels"
                If oWindow IsNot Nothing Then
                    ' Keyed by "Left" or "Right", so one helper counts panels on either side.
                    Return ReturnMultiSlideDoor_NumberOfLRPanels(oWindow, "Left")
                End If
            Case "ReturnMultiSlideDoor_NumberOfRightPanels"
                If oWindow IsNot Nothing Then
                    Return ReturnMultiSlideDoor_NumberOfLRPanels(oWindow, "Right")
                End If
#Region " Reveal "
            Case "ReturnStandardHeadRevealForWindow"
                If oWindow IsNot Nothing Then
                    ' FunctionName is passed through and selects head or side reveal.
                    Return ReturnStandardRevealForWindow(oWindow, FunctionName)
                End If

            Case "ReturnStandardSideRevealForWindow"
                If oWindow IsNot Nothing Then
                    ' Passes FunctionName too, so the two reveal cases reach the same helper with
                    ' different names.
                    Return ReturnStandardRevealForWindow(oWindow, FunctionName)
                End If
#End Region
            Case "CalculateJamblinerLength"
                If oWindow IsNot Nothing Then
                    Return CalculateJamblinerLength(oCommon, oWindow)
                End If
            Case "ReturnRebateWidth", "ReturnRebateHeight"
                If oWindow IsNot Nothing Then
                    ' FunctionName is passed through and selects width or height.
                    Return CalculateSashRebateSize(oWindow, FunctionName)
                End If

                'ADDCD 64935
            Case "CalculateGlassBaseCost"
                If oWindow IsNot Nothing Then
                    ' Base glass cost has its own helper. The actual and generic costs below share
                    ' ComputeGlassCost, keyed by "Actual" or "Generic".
                    Return ComputeGlassBasePriceCost(oWindow)
                End If
            Case "CalculateActualGlassCost"
                If oWindow IsNot Nothing Then
                    ' The key picks the actual glass cost. The next case asks the same helper for
                    ' the generic cost.
                    Return ComputeGlassCost(oWindow, "Actual")
                End If
            Case "CalculateGenericGlassCost"
                If oWindow IsNot Nothing Then
                    Return ComputeGlassCost(oWindow, "Generic")
                End If

                'ADDCD 80044
            Case "GetBaldwinHardwareCost"
                If oWindow IsNot Nothing Then
                    ' Each special hardware case passes a brand key. The extender cases reuse the
                    ' same keys with a separate helper.
                    Return GetSpecialHardwareCost(oWindow, "Baldwin")
                End If
            Case "GetAshleyNortonHardwareCost"
                If oWindow IsNot Nothing Then
                    Return GetSpecialHardwareCost(oWindow, "AshleyNorton")
                End If
            Case "GetBaldwinHardwareExtenderCost"
                If oWindow IsNot Nothing Then
                    ' Extender cost uses its own helper with the same brand keys as the plain
                    ' hardware cost.
                    Return GetSpecialHardwareExtenderCost(oWindow, "Baldwin")
                End If
            Case "GetAshleyNortonHardwareExtenderCost"
                If oWindow IsNot Nothing Then
                    Return GetSpecialHardwareExtenderCost(oWindow, "AshleyNorton")
                End If

            Case "ReturnWhichSideOfCornerMulls"
                If oWindow IsNot Nothing Then
                    ' Stays 0 unless this window is found in one of the side lists.
                    Dim iPriceSide As Integer = 0

                    Dim owinSet As AWindow
                    Dim osmg As MullHelpers.SubMullGroup

                    owinSet = GetParentWindow(oWindow, SubUnitTypes.Windowset)
                    ' The sub mull group is found from the windowset, not from the window, so
                    ' every window in the set searches the same lists.
                    osmg = MullHelpers.GetSMGFromWindow(owinSet)

                    Dim oWinListArr As List(Of WindowList)


                    ' The list index is zero-based, while the result is one-based. Example: a
                    ' window found in the second list returns 2.
                    oWinListArr = Corner_GetWindowListsPerSideFromSMG(osmg)

                    ' No lists means no side can be found, so the result stays 0.
                    If oWinListArr IsNot Nothing Then
                        ' Returns the 1-based index of the side list that holds this exact window
                        ' instance, compared with Is. Returns 0 when the window is not found or
                        ' there are no lists. Exit For leaves only the inner loop, so a window
                        ' present in more than one list gets the last such side.
                        For i As Integer = 0 To oWinListArr.Count - 1

                            For Each oWin As AWindow In oWinListArr.Item(i)
                                ' Is compares references, so a separate window object with the
                                ' same settings does not count as a match.
                                If oWindow Is oWin Then
                                    ' Adding 1 turns the zero-based list index into the side
                                    ' number.
                                    iPriceSide = i + 1
                                    Exit For
                                End If

                            Next
                        Next
                    End If

                    Return iPriceSide
                End If

            Case "ReturnFloorSillOffset"
                ' Calculates the floor sill offset
                If oWindow IsNot Nothing AndAlso oWindow.ParentWrapping IsNot Nothing Then
                    ' Stays 0 for any style or unit that fails one of the checks below.
                    Dim dFloorSillOffset As Single = 0

                    ' oCommon is not passed on to these string lookups.
                    Dim strFloorSillStyle As String = CustomString("GetFloorSillFromWindowOrWrap", Nothing, oWindow)
                    Dim strJambDepth As String = CustomString("GetJambDepthFromWindowOrWrap", Nothing, oWindow)
                    ' The flush interior look matters only on the non-complementary inswing path,
                    ' where "Yes" reduces the jamb depth.
                    Dim strFlushInteriorLook As String = CustomString("GetFlushInteriorLookFromWindowOrWrap", Nothing, oWindow)
                    ' Frac2Num turns the jamb depth string into the number used for banding below.
                    Dim dJambDepth As Single = Frac2Num(strJambDepth)

                    ' Both flags are computed once, before any checks, and reused in the nested
                    ' checks below.
                    Dim bIsVistaLuxe As Boolean = CC_IsVistaLuxe(oWindow)
                    Dim bIsFloorSillAllowed As Boolean = CC_IsFloorSillAllowedOnWindow(oWindow)
                    ' Vintage is read before any checks but affects only the values on the 2.0
                    ' inswing path.
                    Dim bstrVintage As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True, "")

                    ' The offset stays 0 unless every condition holds: the style starts with
                    ' "Match Aluminum", a floor sill is allowed on the window, and the unit is
                    ' Vista LuXe. Inswing is tested before Outswing, so a style containing both
                    ' words takes the inswing path.
                    If strFloorSillStyle.StartsWith("Match") Then
                        ' When a floor sill is not allowed on this window, the offset stays 0 even
                        ' for a matching style.
                        If bIsFloorSillAllowed Then
                            If strFloorSillStyle.StartsWith("Match Aluminum") Then
                                ' Only this unit-type check stands between a matching aluminum
                                ' style and the jamb depth banding.
                                If bIsVistaLuxe Then

                                    ' Contains searches the whole style text, so the inswing test
                                    ' matches wherever the word appears.
                                    If strFloorSillStyle.Contains("Inswing") Then
                                        ' At most one of the three band flags is set. When the
                                        ' style names none of the known sill sizes, none is set
                                        ' and the offset stays 0.
                                        Dim bIsMatchingLessThan6and5Sixteenth As Boolean = False
                                        Dim bIsMatchingLessThan7and5Eighth As Boolean = False
                                        Dim bIsMatchingLargerThan7and5Eighth As Boolean = False
                                        ' This check picks between two band tables: the raw jamb
                                        ' depth with the cut points here, or the flush-adjusted
                                        ' depth with different cut points below.
                                        If CC_IsVistaLuxeFloorSillToMatchComplementary(oWindow) Then 'MKT-11610
                                            ' Jamb depth bands for the complementary sill. For 2
                                            ' 1/8" and 2 1/4" styles the cut points are 6.3125 and
                                            ' 7.3125. For 1 3/4" they are 0.5 lower, at 5.8125 and
                                            ' 6.8125. A style naming none of these sizes sets no
                                            ' band and leaves the offset at 0. The thresholds
                                            ' decide the band, whatever the flag names say.
                                            If strFloorSillStyle.Contains("2 1/8""") Or strFloorSillStyle.Contains("2 1/4""") Then
                                                ' Example: a 2 1/4" style with a jamb depth of 7
                                                ' falls in the middle band and gets 1.34375.
                                                Select Case dJambDepth
                                                    Case Is < 6.3125
                                                        bIsMatchingLessThan6and5Sixteenth = True
                                                    Case Is < 7.3125
                                                        bIsMatchingLessThan7and5Eighth = True
                                                    Case Else
                                                        bIsMatchingLargerThan7and5Eighth = True
                                                End Select
                                            ElseIf strFloorSillStyle.Contains("1 3/4""") Then
                                                ' Example: a 1 3/4" style with a jamb depth of
                                                ' 5.8125 is not below the first cut point, so it
                                                ' takes the middle band.
                                                Select Case dJambDepth
                                                    Case Is < 5.8125
                                                        bIsMatchingLessThan6and5Sixteenth = True
                                                    Case Is < 6.8125
                                                        bIsMatchingLessThan7and5Eighth = True
                                                    Case Else
                                                        bIsMatchingLargerThan7and5Eighth = True
                                                End Select
                                            End If

                                            ' Each band deeper lowers the offset by 0.09375:
                                            ' 1.4375, then 1.34375, then 1.25.
                                            If bIsMatchingLessThan6and5Sixteenth Then
                                                dFloorSillOffset = 1.4375
                                            ElseIf bIsMatchingLessThan7and5Eighth Then
                                                dFloorSillOffset = 1.34375
                                            ElseIf bIsMatchingLargerThan7and5Eighth Then
                                                dFloorSillOffset = 1.25
                                            End If
                                        Else
                                            ' The non-complementary path bands on an adjusted
                                            ' depth and not on the raw jamb depth.
                                            Dim dNewJamb = dJambDepth
                                            ' A flush interior look reduces the effective jamb
                                            ' depth by 5/16 before banding. For example, a jamb of
                                            ' 6.5625 becomes 6.25. For a 2 1/8" style that lands
                                            ' in the middle band, since 5.9375 <= 6.25 < 6.9375.
                                            If strFlushInteriorLook = "Yes" Then
                                                ' 5.0 / 16.0 is floating-point division and gives
                                                ' 0.3125. The flush look is compared with the exact
                                                ' string "Yes".
                                                dNewJamb = dNewJamb - 5.0 / 16.0
                                            End If

                                            ' Cut points here are 5.9375 and 6.9375 for 2 1/8" and
                                            ' 2 1/4" styles, and 5.5625 and 6.5625 for 1 3/4". As
                                            ' above, a style naming none of these sizes leaves the
                                            ' offset at 0.
                                            If strFloorSillStyle.Contains("2 1/8""") Or strFloorSillStyle.Contains("2 1/4""") Then
                                                ' Example: a 2 1/8" style with a jamb of 7.0 and no
                                                ' flush look is not below 6.9375, so it takes the
                                                ' deepest band.
                                                Select Case dNewJamb
                                                    Case Is < 5.9375
                                                        bIsMatchingLessThan6and5Sixteenth = True
                                                    Case Is < 6.9375
                                                        bIsMatchingLessThan7and5Eighth = True
                                                    Case Else
                                                        bIsMatchingLargerThan7and5Eighth = True
                                                End Select
                                            ElseIf strFloorSillStyle.Contains("1 3/4""") Then
                                                ' Example: a 1 3/4" style with a jamb of 6.0 falls
                                                ' between 5.5625 and 6.5625, giving the middle band.
                                                Select Case dNewJamb
                                                    Case Is < 5.5625
                                                        bIsMatchingLessThan6and5Sixteenth = True
                                                    Case Is < 6.5625
                                                        bIsMatchingLessThan7and5Eighth = True
                                                    Case Else
                                                        bIsMatchingLargerThan7and5Eighth = True
                                                End Select
                                            End If

                                            'Vista LuXe 2.0
                                            If CC_IsVistaLuxe2_0InswingSill(oWindow) Then
                                                ' Vintage "#618" is 0.125 lower than other vintages
                                                ' in every band. It uses 1.34375 / 1.25 / 1.15625,
                                                ' against 1.46875 / 1.375 / 1.28125 for other
                                                ' vintages.
                                                If bstrVintage = "#618" Then
                                                    ' Continuing the 1 3/4" example with a jamb of 6.0:
                                                    ' vintage "#618" gives 1.25, and any other vintage
                                                    ' gives 1.375.
                                                    If bIsMatchingLessThan6and5Sixteenth Then
                                                        dFloorSillOffset = 1.34375
                                                    ElseIf bIsMatchingLessThan7and5Eighth Then
                                                        dFloorSillOffset = 1.25
                                                    ElseIf bIsMatchingLargerThan7and5Eighth Then
                                                        dFloorSillOffset = 1.15625
                                                    End If

                                                Else
                                                    If bIsMatchingLessThan6and5Sixteenth Then
                                                        ' Other vintages use the higher set of values for
                                                        ' the same bands.
                                                        dFloorSillOffset = 1.46875
                                                    ElseIf bIsMatchingLessThan7and5Eighth Then
                                                        dFloorSillOffset = 1.375
                                                    ElseIf bIsMatchingLargerThan7and5Eighth Then
                                                        dFloorSillOffset = 1.28125
                                                    End If
                                                End If
                                            Else
                                                ' Inswing sills that are not Vista LuXe 2.0 use the
                                                ' same 0.09375 steps, starting lower: 1.15625 /
                                                ' 1.0625 / 0.96875.
                                                If bIsMatchingLessThan6and5Sixteenth Then
                                                    ' For that same example on a sill that fails the 2.0
                                                    ' check, the middle band gives 1.0625.
                                                    dFloorSillOffset = 1.15625
                                                ElseIf bIsMatchingLessThan7and5Eighth Then
                                                    dFloorSillOffset = 1.0625
                                                ElseIf bIsMatchingLargerThan7and5Eighth Then
                                                    dFloorSillOffset = 0.96875
                                                End If
                                            End If
                                        End If
                                    ElseIf strFloorSillStyle.Contains("Outswing") Then
                                        ' Outswing uses one fixed offset, with no regard to jamb
                                        ' depth or sill size.
                                        dFloorSillOffset = 1.1875
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Returned even when 0. Once the window and its wrapping exist, this case
                    ' never reaches the final Return 0.
                    Return dFloorSillOffset
                End If

            Case "ReturnFloorYCoordinate"
                ' The wrapping guard only decides whether the case runs. The SMG is taken from the
                ' window itself.
                If oWindow IsNot Nothing AndAlso oWindow.ParentWrapping IsNot Nothing Then
                    Dim dFirstColumnY As Single = 0
                    Dim bIsDoor = CC_IsDoor(oWindow)
                    ' Here the SMG comes from the window passed in, while the corner mull case
                    ' takes it from the parent windowset.
                    Dim osmg As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
                    ' The result starts from the first WID's StartY. The first later WID that is a
                    ' door sets the result and ends the loop. Until then, the lowest StartY seen
                    ' wins. Index 0 is never tested as a door. Example: StartY 10, then 4, then a
                    ' door at 7 gives 4 and then 7, so the result is 7. A missing SMG or an empty
                    ' WID list returns 0.
                    If osmg IsNot Nothing AndAlso osmg.WIDs.Count > 0 Then
                        ' The loop walks the WIDs in group order, so when a door is present the
                        ' result depends on that order.
                        For i As Integer = 0 To osmg.WIDs.Count - 1
                            If i = 0 Then
                                ' The first WID seeds the result whether or not it is a door.
                                dFirstColumnY = osmg.WIDs.Item(i).StartY
                            Else
                                ' Only WIDs after the first are tested as doors. A door stops the
                                ' scan even if a later WID sits lower.
                                If CC_IsDoor(osmg.WIDs.Item(i)) Then
                                    dFirstColumnY = osmg.WIDs.Item(i).StartY
                                    Exit For
                                Else
                                    If osmg.WIDs.Item(i).StartY < dFirstColumnY Then
                                        dFirstColumnY = osmg.WIDs.Item(i).StartY
                                    End If
                                End If
                            End If
                        Next
                    End If

                    Return dFirstColumnY
                End If

            Case "VivanteInstallationClipQty"
                If oWindow IsNot Nothing Then
                    Return ReturnVivanteInstallationClipQty(oWindow)
                End If
            Case Else
                ' Names not handled above are passed on. A quote whose PriceBook is not 8 goes to
                ' the 2020 libraries. PriceBook 8, or no quote at all, goes to the 2021 libraries.
                ' Both sets are tried in the order RG, JK, MM, RH, JM, and the first library that
                ' leaves element 3 True supplies the value. If none does, control drops to the
                ' final Return 0.
                If oWindow Is Nothing Then Exit Select
                ' AndAlso keeps PriceBook from being read when there is no quote. Any PriceBook
                ' other than 8 takes the 2020 branch. Example: PriceBook 7 goes to the 2020
                ' libraries and PriceBook 8 to the 2021 libraries.
                If oWindow.LibraryObject.Quote IsNot Nothing AndAlso oWindow.LibraryObject.Quote.PriceBook <> 8 Then
                    'When RG
                    NestedFunctionValue = oWindow.LibraryObject.RunPKLibraryClassFunction(1020, "TaldaNix_2020", "CustomValue", oParameters)
                    ' The same array goes to every library in the chain, so the first one that
                    ' sets element 3 to True stops the chain. A later library that also knows the
                    ' name is never asked.
                    If oParameters(3) Then
                        ' Each library in a chain is called with its own number and class name but
                        ' with the same method name, CustomValue, and the same array.
                        ' FunctionName, oCommon and oWindow reach it in elements 0 to 2.
                        Return NestedFunctionValue
                    Else
                        'When JK
                        NestedFunctionValue = oWindow.LibraryObject.RunPKLibraryClassFunction(1021, "Pricing_JK_2020", "CustomValue", oParameters)
                        ' Element 3 is read as a Boolean after each call. A library that does not
                        ' handle the name must leave it False for the chain to go on.
                        If oParameters(3) Then
                            Return NestedFunctionValue
                        Else
                            'When MM
                            NestedFunctionValue = oWindow.LibraryObject.RunPKLibraryClassFunction(1022, "Pricing_MM_2020", "CustomValue", oParameters)
                            ' The MM library is asked only after RG and JK have both left the flag
                            ' unset.
                            If oParameters(3) Then
                                Return NestedFunctionValue
                            Else
                                'When RH
                                NestedFunctionValue = oWindow.LibraryObject.RunPKLibraryClassFunction(1023, "Pricing_RH_2020", "CustomValue", oParameters)
                                If oParameters(3) Then
                                    Return NestedFunctionValue
                                Else
                                    'When JM
                                    NestedFunctionValue = oWindow.LibraryObject.RunPKLibraryClassFunction(1024, "Pricing_JM_2020", "CustomValue", oParameters)
                                    If oParameters(3) Then
                                        ' When the last library in the 2020 chain also leaves the
                                        ' flag unset, control leaves the Select and returns 0.
                                        Return NestedFunctionValue
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    'When RG
                    NestedFunctionValue = oWindow.LibraryObject.RunPKLibraryClassFunction(1015, "TaldaNix_2021", "CustomValue", oParameters)
                    ' The 2021 chain mirrors the 2020 chain step for step, with its own library
                    ' numbers.
                    If oParameters(3) Then
                        Return NestedFunctionValue
                    Else
                        'When JK
                        NestedFunctionValue = oWindow.LibraryObject.RunPKLibraryClassFunction(1016, "Pricing_JK_2021", "CustomValue", oParameters)
                        ' Holds the same position in the chain as JK in the 2020 branch.
                        If oParameters(3) Then
                            Return NestedFunctionValue
                        Else
                            'When MM
                            NestedFunctionValue = oWindow.LibraryObject.RunPKLibraryClassFunction(1017, "Pricing_MM_2021", "CustomValue", oParameters)
                            If oParameters(3) Then
                                Return NestedFunctionValue
                            Else
                                'When RH
                                NestedFunctionValue = oWindow.LibraryObject.RunPKLibraryClassFunction(1018, "Pricing_RH_2021", "CustomValue", oParameters)
                                If oParameters(3) Then
                                    Return NestedFunctionValue
                                Else
                                    'When JM
                                    NestedFunctionValue = oWindow.LibraryObject.RunPKLibraryClassFunction(1019, "Pricing_JM_2021", "CustomValue", oParameters)
                                    If oParameters(3) Then
                                        ' After the last 2021 library, the outcome matches the
                                        ' 2020 chain: its value is used only if the flag was set.
                                        Return NestedFunctionValue
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
        End Select
        ' Shared fall-through for every case that did not return, and for names that no regional
        ' library handled.
        Return 0
    End Function

#End Region


#End Region

End Class
