' Builds three things from a window's configuration: a common-frame product name for a window, an
' ordered list of windows linked to a starting window through shared mulls, and a unit's glass or
' door sub-units. GenerateFrameGroups_Manual_CreateWindowList grows its group by calling
' GenerateFrameGroups_Manual_VerifyCommonMull on each pair of facing sides, then orders the group
' by start coordinates. The product-name function reads configuration answers through
' GetQuestionCurrentBackEndValue and the CC_ and BB_ tests. It returns an empty string whenever
' the window does not qualify.
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Printing
Imports WeltaRia.PKDataAccess.ADO
Imports System.Collections.Generic
Imports System.Text.RegularExpressions

Partial Public Class CSSharedFunctions : Inherits VSAPKLibrary
#Region "Public Frame Group Functions"
    ''' <summary>
    ''' Returns a dash-joined product name for the window's common frame, or "" when no common frame
    ''' applies. Only windows whose SeriesName is exactly one of the three listed series can get a
    ''' name. All others fall straight through to the label and return the initial "".
    ''' </summary>
    Private Shared Function GenerateFrameGroups_Manual_GetCommonFrameProductName(ByVal oWindow As AWindow) As String 'TFS 1107
        Dim strProduct As String = "" 'TFS 1107. 'TFS 2331. 
        If oWindow.SeriesName = "Heritage Series" Or oWindow.SeriesName = "Classic Series" Or oWindow.SeriesName = "Ultra Series" Then 'TFS 1107
            Dim oWrapping As VSAWrapping = oWindow.ParentWrapping
            Dim sCasingQuestion As String = "Casing-Jambs-Trim"
            Dim sCasingOption As String = "Jamb All Units Individually to Full Jamb Depth"
            Dim sCasingValue As String 'TFS 1107
            Dim sPerformance As String 'TFS 1107
            Dim sFrameType As String 'TFS 1107
            Dim sFrameModel As String 'TFS 1107
            Dim sScreenStyle As String 'TFS 1107
            Dim sRecessOption As String 'TFS 1107
            Dim bIsCasement As Boolean 'TFS 1107
            Dim bIsAwning As Boolean 'TFS 1107
            Dim bIsPicture As Boolean 'TFS 1107
            Dim bIsTransom As Boolean 'TFS 1107
            Dim bIsCasementBay As Boolean 'TFS 1107
            Dim bIsRadiusHead As Boolean 'TFS 1107
            Dim bIsSlidingDoorTransom As Boolean 'TFS 2331. 
            Dim bIsSwingingDoorTransom As Boolean 'TFS 2331.
            Dim bIsUserOnDevServer As Boolean 'TFS 2622.
            Dim bIsCS2 As Boolean
            Dim sFrameHinging As String  'TFS 2464.
            ' The casing answer is read from the parent wrapping rather than the window itself.
            ' Every other answer and shape test comes from the window.
            sCasingValue = GetQuestionCurrentBackEndValue(oWrapping, sCasingQuestion, sCasingOption)
            sPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")
            sFrameType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type")
            sFrameModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
            sScreenStyle = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen")
            sRecessOption = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Retractable Screen with Recessed Head Location")
            bIsCasement = CC_IsCasement(oWindow)
            bIsAwning = CC_IsAwning(oWindow)
            bIsPicture = CC_IsCasementAwningPicture(oWindow)
            bIsTransom = CC_IsCasementAwningTransom(oWindow)
            bIsSlidingDoorTransom = CC_IsSlidingDoorTransom(oWindow) 'TFS 2331. 
            bIsSwingingDoorTransom = CC_IsSwingingDoorTransom(oWindow) 'TFS 2331. 
            bIsUserOnDevServer = CC_IsUserOnDevServer(oWindow) 'TFS 2622. 
            bIsRadiusHead = CC_IsRadiusHead(oWindow) 'TFS 2622. 
            bIsCasementBay = False 'TFS 1107
            If CC_IsCasementBay(oWindow) Then 'TFS 1107
                ' A casement bay only counts when the window is neither the first nor the last
                ' window of its windowset. With windows A, B, C, only B qualifies, and a window
                ' whose windowset is Nothing or empty never does.
                If oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.Windows.Count > 0 AndAlso Not (oWindow Is oWindow.ParentWindowset.Windows(0) Or oWindow Is oWindow.ParentWindowset.Windows(oWindow.ParentWindowset.Windows.Count - 1)) Then 'TFS 1107
                    bIsCasementBay = True 'TFS 1107
                End If
            End If
            ' Windowsets whose outside frames touch are named "BOW-<series>" and skip every check
            ' below. Otherwise, because And binds tighter than Or, the next test passes for any
            ' casement, awning, inner casement bay or picture unit. A casement/awning transom
            ' passes only with Frame Type "Sash Set". A sliding or swinging door transom passes
            ' only with "Sash Set" plus a Match Crank Out or Match Push Out profile model.
            If BB_DoOutsideFramesTouch(oWindow.ParentWindowset) Then
                strProduct = "BOW" 'TFS 2331. 
                strProduct &= "-" & oWindow.SeriesName 'TFS 1107
            ElseIf bIsCasement Or bIsAwning Or bIsCasementBay Or bIsPicture Or bIsTransom And sFrameType = "Sash Set" Or (bIsSlidingDoorTransom Or bIsSwingingDoorTransom) And sFrameType = "Sash Set" And (sFrameModel = "Match Crank Out Profile" Or sFrameModel = "Match Push Out Profile") Then 'TFS 2331. 'TFS 2939. TFS 3363. 'TFS 1107.
                ' Any one of these excludes the window and leaves "": casing answer starting
                ' "Yes", Impact or Hurricane performance, or a non-rectangular Push Out model with
                ' a swinging screen. A Classic Series radius-head window or a recessed retractable
                ' screen head also excludes it.
                If Not (sCasingValue.StartsWith("Yes") Or sPerformance.Contains("Impact") Or sPerformance.Contains("Hurricane") Or sFrameModel.Contains("Push Out") And sScreenStyle.Contains("Swinging Screen") And Not oWindow.Shape = WindowTypes.Rectangle Or oWindow.SeriesName = "Classic Series" And bIsRadiusHead Or sRecessOption = "Yes") Then 'TFS 2726. 'TFS 2866. 'TFS 3367.
                    Select Case oWindow.Shape 'TFS 2726.
                        ' For these radius shapes the jump happens before strProduct is assigned
                        ' in this branch, so the function returns "".
                        Case WindowTypes.Arched, WindowTypes.Eyebrow, WindowTypes.RadiusBox, WindowTypes.RadiusTop, WindowTypes.QuadRadiusBox, WindowTypes.QuadRadiusTop, WindowTypes.RadiusDome, WindowTypes.RadiusRightRectangle, WindowTypes.RadiusRightTriangle, WindowTypes.RadiusLeftRectangle, WindowTypes.RadiusLeftTriangle, WindowTypes.TrapazoidLeftRadiusTop, WindowTypes.TrapazoidRightRadiusTop, WindowTypes.TriangleLeftRadiusTop, WindowTypes.TriangleRightRadiusTop 'TFS 3238.
                            GoTo NoCommonFrame 'TFS 2739.
                    End Select
                    bIsCS2 = True
                    If bIsCS2 = True Then
                        ' Units wider than 144 get no common frame name.
                        If oWindow.Width > 144 Then 'TFS 1107
                            Return ""
                        End If
                        strProduct = "CS2" 'TFS 1107
                        strProduct &= "-" & oWindow.SeriesName 'TFS 1107
                        ' Strips "Match" and "Profile" from the model and trims the result. For
                        ' example, "Match Crank Out Profile" becomes " Crank Out " and then "Crank
                        ' Out", giving "CS2-Heritage Series-Crank Out".
                        strProduct &= "-" & Trim(Replace(Replace(sFrameModel, "Match", ""), "Profile", "")) 'TFS 1107
                    Else
                        If oWindow.Width > 36 Then 'TFS 1107
                            Return ""
                        End If
                        strProduct = "CS1" 'TFS 1107
                        strProduct &= "-" & oWindow.SeriesName 'TFS 1107
                        If bIsCasementBay Then 'TFS 1107
                            strProduct &= "-Casement Bay" 'TFS 1107
                        ElseIf bIsCasement Then 'TFS 1107
                            strProduct &= "-Casement" 'TFS 1107
                        ElseIf bIsAwning Then 'TFS 1107
                            strProduct &= "-Awning" 'TFS 1107
                        ElseIf bIsPicture Then 'TFS 1107
                            strProduct &= "-Casement/Awning Picture" 'TFS 1107
                        ElseIf bIsTransom Then 'TFS 1107
                            strProduct &= "-Casement/Awning Transom" 'TFS 1107
                        ElseIf bIsSlidingDoorTransom Then 'TFS 2331. 
                            strProduct &= "-Sliding Door Transom" 'TFS 2331. 
                        ElseIf bIsSwingingDoorTransom Then 'TFS 2331. 
                            strProduct &= "-Swinging Door Transom" 'TFS 2331. 
                        End If
                        strProduct &= "-" & sFrameModel 'TFS 1107
                    End If
                    'Begin TFS 2464.
                    sFrameHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
                    ' An "EP Push Out" model gets a "-S" suffix when the Hinging answer is "S" or
                    ' blank. Any other hinging value leaves the name unchanged.
                    If sFrameModel.Contains("EP Push Out") And (sFrameHinging = "S" Or sFrameHinging = "") Then
                        strProduct &= "-S" 'TFS 1493
                    End If
                    'End TFS 2464. 
                    strProduct &= "-" & GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile") 'TFS 1107
                    ' The final form is CS2-<series>-<model>[-S]-<clad profile>-<exterior frame
                    ' species>. Each part is appended as returned, even if it is empty.
                    strProduct &= "-" & GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior").Species 'TFS 1107
                End If
            End If
        End If
' Every path that does not return early, including the radius-shape jump, exits here with whatever
' strProduct holds.
NoCommonFrame:
        Return strProduct
    End Function
    ''' <summary>
    ''' Returns oW plus every window in oWindowList linked to it, directly or through other group
    ''' members, by a shared mull of the kind strMullOption allows. The result is ordered by start
    ''' position.
    ''' </summary>
    Private Shared Function GenerateFrameGroups_Manual_CreateWindowList(ByVal oWindowList As WindowList, ByVal oW As Window, ByVal strMullOption As String) As WindowList
        Dim oItemCopy As WindowList = New WindowList
        Dim oCommonFrameList As WindowList = New WindowList
        oCommonFrameList.Add(oW)
        ' The full scan repeats Count times, so a window checked before its neighbour joined the
        ' group is picked up on a later pass. This covers chains up to the list length.
        For i As Integer = 0 To oWindowList.Count - 1
            For Each oWindow As AWindow In oWindowList
                Dim bAddedIsTrue As Boolean = False
                ' Membership is tested by reference, so each window enters the group at most once.
                For j As Integer = 0 To oCommonFrameList.Count - 1
                    If oWindow Is oCommonFrameList.Item(j) Then
                        bAddedIsTrue = True
                        Exit For
                    End If
                Next
                If bAddedIsTrue = False Then
                    For Each oCurrentWindow As AWindow In oCommonFrameList
                        ' Facing sides are paired: the candidate's left mulls against a member's
                        ' right mulls, right against left, top against bottom, and bottom against
                        ' top. A match on the first pair goes straight to the add.
                        If Not GenerateFrameGroups_Manual_VerifyCommonMull(oWindow.LeftMulls, oCurrentWindow.RightMulls, strMullOption) Then
                            If GenerateFrameGroups_Manual_VerifyCommonMull(oWindow.RightMulls, oCurrentWindow.LeftMulls, strMullOption) Then
                                'Add to Common Frame List
                            ElseIf GenerateFrameGroups_Manual_VerifyCommonMull(oWindow.TopMulls, oCurrentWindow.BottomMulls, strMullOption) Then
                                'Add to Common Frame List
                            ElseIf GenerateFrameGroups_Manual_VerifyCommonMull(oWindow.BottomMulls, oCurrentWindow.TopMulls, strMullOption) Then
                                'Add to Common Frame List
                            Else
                                ' No side is shared with this member, so the next member is tried.
                                ' If none match, the window stays out until a later pass.
                                Continue For
                            End If
                        End If
                        ' The inner loop is left immediately after the group list grows, so the
                        ' loop over that same list never continues past the change.
                        oCommonFrameList.Add(oWindow)
                        Exit For
                    Next
                End If

            Next
        Next
        'create list for sort
        Dim oLstX As New List(Of Single)
        ' Collects the distinct start coordinates of group members, compared with exact Single
        ' equality, to drive the ordering below.
        Dim oLstY As New List(Of Single)
        For Each oW1 As Window In oCommonFrameList
            If Not oLstX.Contains(oW1.StartX) Then oLstX.Add(oW1.StartX)
            If Not oLstY.Contains(oW1.StartY) Then oLstY.Add(oW1.StartY)
        Next
        oLstX.Sort()
        oLstY.Sort()

        Dim bIsHorzMulled As Boolean = False 'TFS 2622. 
        If oW.ParentWindowset IsNot Nothing Then
            If oW.ParentWindowset.ParentWindowGroup IsNot Nothing Then
                ' Column-first order is used only when the windowset's window group holds exactly
                ' one windowset and the group spans more than one distinct StartY. A windowset or
                ' group of Nothing falls back to row-first order.
                If oW.ParentWindowset.ParentWindowGroup.WindowSets.Count = 1 And oLstY.Count > 1 Then
                    bIsHorzMulled = True 'TFS 2622. 
                End If
            End If
        End If
        ' Column-first: windows at (0,0), (30,0) and (0,40) come out as (0,0), (0,40), (30,0).
        ' Windows sharing identical start coordinates are all added in group order.
        If bIsHorzMulled Then 'TFS 2622. 
            For Each dFx As Single In oLstX
                For Each dFy As Single In oLstY
                    For Each oFrameWindow As Window In oCommonFrameList
                        If oFrameWindow.StartX = dFx And oFrameWindow.StartY = dFy Then
                            oItemCopy.Add(oFrameWindow)
                        End If
                    Next
                Next
            Next
        Else
            ' Row-first: the same windows come out as (0,0), (30,0), (0,40).
            For Each dFy As Single In oLstY
                For Each dFx As Single In oLstX
                    For Each oFrameWindow As Window In oCommonFrameList
                        If oFrameWindow.StartX = dFx And oFrameWindow.StartY = dFy Then
                            oItemCopy.Add(oFrameWindow)
                        End If
                    Next
                Next
            Next
        End If
        Return oItemCopy

    End Function
    ''' <summary>
    ''' Returns True when some mull object appears in both lists, compared by reference, and that
    ''' mull's type passes strMullOption. Empty lists, or an option other than the three cases,
    ''' always give False.
    ''' </summary>
    Private Shared Function GenerateFrameGroups_Manual_VerifyCommonMull(ByVal oMullList1 As MullList, ByVal oMullList2 As MullList, ByVal strMullOption As String) As Boolean

        'Loop through each mull on window and compare it to the right mulls of current window being checked. If the same mull object is in each list, 
        'the window is a part of the current common frame and it needs to be added to the WindowList and marked as classified. 
        For Each oMull1 As Mull In oMullList1
            For Each oMull2 As Mull In oMullList2
                If oMull1 Is oMull2 Then
                    ' "FactoryMull" accepts only factory mulls, and "FactoryOrFieldMull" adds
                    ' field mulls. "IntegralMull" needs a factory mull whose selected option's
                    ' backend name contains "Integral", and a Nothing selected option is rejected
                    ' without being read.
                    Select Case strMullOption 'NOTE: Common frames are now chosen manually. Leaving this code in because it ranks mull types
                        Case "FactoryMull"
                            If oMull1.MullType = MullTypes.Factory Then
                                Return True
                            End If
                        Case "FactoryOrFieldMull"
                            If oMull1.MullType = MullTypes.Factory Or oMull1.MullType = MullTypes.Field Then
                                Return True
                            End If
                        Case "IntegralMull"
                            If oMull1.MullType = MullTypes.Factory AndAlso oMull1.SelectedMullOption IsNot Nothing AndAlso oMull1.SelectedMullOption.BackendName.Contains("Integral") Then
                                Return True
                            End If
                    End Select
                End If
            Next
        Next
        ' A shared mull of the wrong type does not end the search; the remaining pairs are still
        ' checked before False is returned.
        Return False
    End Function
    ''' <summary>
    ''' Returns sub-units in one of two ways, chosen by the product type's text: glass sub-units for
    ''' ordinary units, door sub-units for stile-and-rail and multi-sliding doors.
    ''' </summary>
    Public Shared Function GetGlassSubAssemblies(ByVal oWindow As AWindow) As WindowList
        Dim oSubAssemblyIdList As New WindowList
        Dim oUnit As Window
        Dim oDoor As Window
        Dim oLeftDoor As Window
        Dim oRightDoor As Window
        Dim oRightMostActive As Window
        Dim oRightMostPassive As Window
        ' The ElseIf test is the exact complement of this one, so one branch always runs. Here
        ' only direct sub-units whose SubUnitName contains "Glass" are collected, and nested
        ' levels are not searched.
        If Not oWindow.ProductType.ToString().Contains("StileAndRailDoor") And Not oWindow.ProductType.ToString().Contains("MultiSlidingDoor") Then 'TFS 3317. 
            For Each oUnit In oWindow.SubUnits
                If oUnit.SubUnitName.Contains("Glass") Then
                    oSubAssemblyIdList.Add(oUnit)
                End If
            Next
        ElseIf oWindow.ProductType.ToString().Contains("StileAndRailDoor") Or oWindow.ProductType.ToString().Contains("MultiSlidingDoor") Then 'TFS 3317.
            ' Walks the sub-unit tree six levels deep, adding every Door-type sub-unit in
            ' depth-first order with each parent before its children. Door sub-units nested deeper
            ' than six levels are never visited.
            For Each oUnit In oWindow.SubUnits
                If oUnit.SubUnitType = SubUnitTypes.Door Then
                    oSubAssemblyIdList.Add(oUnit)
                End If
                'check for acitve passive
                For Each oDoor In oUnit.SubUnits
                    If oDoor.SubUnitType = SubUnitTypes.Door Then
                        oSubAssemblyIdList.Add(oDoor)
                    End If
                    For Each oLeftDoor In oDoor.SubUnits
                        If oLeftDoor.SubUnitType = SubUnitTypes.Door Then
                            oSubAssemblyIdList.Add(oLeftDoor)
                        End If
                        For Each oRightDoor In oLeftDoor.SubUnits
                            If oRightDoor.SubUnitType = SubUnitTypes.Door Then
                                oSubAssemblyIdList.Add(oRightDoor)
                            End If
                            For Each oRightMostActive In oRightDoor.SubUnits
                                If oRightMostActive.SubUnitType = SubUnitTypes.Door Then
                                    oSubAssemblyIdList.Add(oRightMostActive)
                                End If
                                'check for passive
                                For Each oRightMostPassive In oRightMostActive.SubUnits
                                    If oRightMostPassive.SubUnitType = SubUnitTypes.Door Then 'TFS 2220. 
                                        oSubAssemblyIdList.Add(oRightMostPassive)
                                    End If
                                Next
                            Next
                        Next
                    Next
                Next
            Next
        End If
        ' The list is empty, never Nothing, when no matching sub-units exist.
        Return oSubAssemblyIdList
    End Function

#End Region
End Class
