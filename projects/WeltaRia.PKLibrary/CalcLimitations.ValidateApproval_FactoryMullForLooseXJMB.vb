' Raises soft mulling limitations on an assembly and supplies the window-grouping, geometry and
' traversal helpers around them. ValidateApproval_FactoryMullForLooseXJMB reads the wrapping
' answers of the first window, groups the sub mull group's windows into extension-jamb lists
' through a PK library call, and gathers the factory or field mulls that join windows inside each
' list with ReturnConnectedMulls. It then flags field mulls that sit outside those lists yet join
' full- and basic-jamb units. ValidateApproval_CornerUnitMulls checks every mull from
' ValidateApproval_GetAllFactoryFieldMulls against corner rules. Both return True once they have
' added at least one limitation through AddWindowLimitation_Soft, and the other helpers grow
' groups over shared factory mulls, measure a list's bounding box, collect nested subunits and
' walk question groups.
Imports WeltaRia.PKLibrary.CommonConstants
Imports TormeVex
Imports WeltaRia.CommonConstants.CC
Imports WeltaRia.CommonConstants.CCPO
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia.PKLibrary.CSSharedFunctions
Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

    ''' <summary>
    ''' The work runs behind nested gates, and any failed gate returns False with no limitation. The
    ''' gates are: the assembly has mulls; the sub mull group of the first window exists with its
    ''' window and mull lists; the jamb answers allow loose jambs; there is at least one field mull;
    ''' and every window of that group passes the VistaLuxe and non-complementary checks. The result
    ''' is True when at least one field mull received a limitation.
    ''' </summary>
    Private Function ValidateApproval_FactoryMullForLooseXJMB(ByRef oCommon As AVSACommon) As Boolean
        ' Stays False unless the field mull loop further down adds at least one limitation.
        Dim bReturnValue As Boolean = False
        If oCommon.Mulls.Count > 0 Then
            'Get the SMG from the first window
            Dim oSmallestSMG As SubMullGroup = GetSMGFromWindow(oCommon.Windows.Item(0))

            ' Without a sub mull group there are no windows to group, so the method returns False.
            If Not oSmallestSMG Is Nothing Then
                If Not oSmallestSMG.WIDs Is Nothing AndAlso Not oSmallestSMG.Mulls Is Nothing Then
                    'Start by gettting the Casing Jambs & Trim Question Options
                    Dim sAllMulledUnitsCA As String = CommonConstants.GetQuestionCurrentBackEndValue(oCommon.Windows.Item(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True, "")
                    ' This answer is only tested by prefix below, so any value that begins with
                    ' "Yes" turns the check off.
                    Dim sAllMulledUnits As String = CommonConstants.GetQuestionCurrentBackEndValue(oCommon.Windows.Item(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb All Units Individually to Full Jamb Depth", True, "")
                    ' Only these three answers to "Jambs Applied" continue. "Mixed (Apply Where
                    ' Possible)" later gets a narrower test than the other two.
                    If sAllMulledUnitsCA = "No" Or sAllMulledUnitsCA = "Component Back-Order" Or sAllMulledUnitsCA = "Mixed (Apply Where Possible)" Then
                        ' When every unit is jambed individually to full depth, no loose extension
                        ' jambs are mixed in, so the check stops here.
                        If sAllMulledUnits.StartsWith("Yes") = False Then
                            'If either of these two question options were no, then we want to make sure there is a Field Mull wherever there is a a full and loose job mulled together
                            'Let's first get the current field mulls (only)
                            Dim FieldMulls As New MullList
                            ' Only field-applied mulls are candidates for the limitation. Factory
                            ' mulls are used later only as evidence inside a jamb group.
                            For Each oMull As Mull In oCommon.Mulls
                                If oMull.MullType = MullTypes.FieldApply Then
                                    FieldMulls.Add(oMull)
                                End If
                            Next
                            ' With no field mull there is nothing to flag, so the grouping work
                            ' below is skipped.
                            If FieldMulls.Count > 0 Then
                                'Does this assembly have Loose XJBs
                                'Select Left Right Top Bottom Connected Windows.  In the event that the jambs can all never be applied to any of the four sides of an assembly the code should consider the user may want a Field Mull
                                '****** Run PKLibrary function to find Middle Unit or Loose Unit even if System Assigned Subfeature break is in there - Used in Loose XJB Mull Limitation
                                Dim iSmallMulledUnits As Integer = 0
                                ' The count is kept so that the next test can require every window
                                ' in the group to qualify.
                                For Each oW As AWindow In oSmallestSMG.WIDs
                                    If CC_IsVistaLuxe(oW) = True And CC_IsComplementaryProducts(oW) = False Then
                                        iSmallMulledUnits += 1
                                    End If
                                Next
                                ' Both parts must hold: the group is not empty, and every window
                                ' in it passes. With 3 windows of which 2 qualify, the counts 2
                                ' and 3 differ and the method returns False.
                                If iSmallMulledUnits > 0 And iSmallMulledUnits = oSmallestSMG.WIDs.Count Then
                                    'We then need to find all the extension jambable Windowlists
                                    'Get all the corner W windows, and if a corner W window is not already selected and the windowlist for the window then
                                    'Create a windowlist for the corner W window and add it to selected windowlist x
                                    'Get Interior Casing Infomation from the SMG
                                    Dim oIntMulledCasingInfo As Dictionary(Of Mull, MilenixInteriorMullCasingInfo) = GetInteriorMullCasingInfo(oSmallestSMG)
                                    'Get the SMG Sides
                                    Dim oSMGSidesOnly As List(Of WindowList) = Corner_GetWindowListsPerSideFromSMG(oSmallestSMG)
                                    ' When no per-side lists come back, the whole window list of
                                    ' the group is treated as a single side, so the grouping loop
                                    ' still runs once.
                                    If oSMGSidesOnly.Count = 0 Then
                                        oSMGSidesOnly.Add(oSmallestSMG.WIDs)
                                    End If
                                    ' Each entry is the window list that the library function
                                    ' returns for one seed window. Its position is later paired
                                    ' with the same position in oSMGSideMulls.
                                    Dim oXJBWindowLists As New List(Of WindowList)
                                    ' Each window on each side seeds a new list unless an earlier
                                    ' list already holds it. For sides [A,B] and [B,C], if the
                                    ' list built from A already contains B, then B is skipped on
                                    ' both sides and only C can seed a second list.
                                    For GroupNumSides As Integer = 0 To oSMGSidesOnly.Count - 1
                                        For Each oW As AWindow In oSMGSidesOnly.Item(GroupNumSides)
                                            ' The flag starts True and is cleared when oW is found
                                            ' in any list already built, so True here means the
                                            ' window is not yet covered.
                                            Dim bWindowAlreadyInList As Boolean = True
                                            For Each oWL As WindowList In oXJBWindowLists
                                                For Each oSelectedW As AWindow In oWL
                                                    If oSelectedW Is oW Then
                                                        bWindowAlreadyInList = False
                                                    End If
                                                Next
                                            Next
                                            If bWindowAlreadyInList = True Then
                                                ' The object array is the argument list passed to
                                                ' the library function. Its result is added as
                                                ' returned, one list for each uncovered window.
                                                oXJBWindowLists.Add(LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "WoodAddExtensionJambParts_CreateXJBWindowList", New Object() {oW, oSmallestSMG, oSMGSidesOnly.Item(GroupNumSides), oIntMulledCasingInfo}))
                                            End If
                                        Next
                                    Next

                                    'END PK LIBRARY CODE
                                    Dim oSMGSideMulls As New List(Of MullList)
                                    ' Exactly one MullList is added for each extension-jamb list,
                                    ' even an empty one, so positions in the two lists stay
                                    ' matched.
                                    For Each oSelectedW As WindowList In oXJBWindowLists
                                        Dim oWindowSideMulls As New MullList
                                        'Let's make sure there is more than one concerned side
                                        If oSelectedW.Count > 1 Then
                                            Dim bConnectedWindowsFound As Boolean = False
                                            'if more than one window is involved then let's find any mulled joins on connected sides.  If at any point there is NOT a jamb break on a side then we'll send to the following logic
                                            For GroupNumSides As Integer = 0 To oSelectedW.Count - 1
                                                If Not GroupNumSides = oSelectedW.Count - 1 Then
                                                    For innerLoop As Integer = GroupNumSides + 1 To oSelectedW.Count - 1
                                                        Dim oEachSideMullsList As New MullList
                                                        ' Each edge is matched with its opposite edge: the
                                                        ' left edge of window i against the right edge of
                                                        ' window j, and so on. Only the two edge pairings
                                                        ' listed here are checked for each pair.
                                                        oEachSideMullsList.AddRange(ReturnConnectedMulls(oSelectedW.Item(GroupNumSides).LeftMulls, oSelectedW.Item(innerLoop).RightMulls))
                                                        oEachSideMullsList.AddRange(ReturnConnectedMulls(oSelectedW.Item(GroupNumSides).RightMulls, oSelectedW.Item(innerLoop).LeftMulls))
                                                        oEachSideMullsList.AddRange(ReturnConnectedMulls(oSelectedW.Item(GroupNumSides).TopMulls, oSelectedW.Item(innerLoop).BottomMulls))
                                                        oEachSideMullsList.AddRange(ReturnConnectedMulls(oSelectedW.Item(GroupNumSides).BottomMulls, oSelectedW.Item(innerLoop).TopMulls))
                                                        For Each oM As Mull In oEachSideMullsList
                                                            ' One mull can join several pairs, so it is added
                                                            ' only once for each list.
                                                            If oWindowSideMulls.Contains(oM) = False Then
                                                                oWindowSideMulls.Add(oM)
                                                            End If
                                                        Next
                                                    Next
                                                End If
                                            Next
                                        End If
                                        oSMGSideMulls.Add(oWindowSideMulls)
                                    Next

                                    ' This holds by construction, because the loop above adds one
                                    ' MullList for each window list. It guards the shared indexing
                                    ' used in the Mixed branch.
                                    If oXJBWindowLists.Count = oSMGSideMulls.Count Then
                                        'Now iterate through the field mulls and see if the mull contains a loose xjbable window
                                        For Each oFieldMull As Mull In FieldMulls
                                            ' Both flags are reset for each field mull, so each
                                            ' mull is judged and reported on its own.
                                            Dim ShowLimitation As Boolean = False
                                            Dim ShouldContinue As Boolean = True
                                            For Each oMullList As MullList In oSMGSideMulls
                                                ' A field mull that already joins two windows inside
                                                ' one extension-jamb list is not flagged.
                                                If oMullList.Contains(oFieldMull) Then
                                                    ShouldContinue = False
                                                    Exit For
                                                End If
                                            Next
                                            If ShouldContinue = True Then
                                                ' The neighbours are collected from all four sides
                                                ' of the mull, whatever its orientation.
                                                Dim oXJBWL As New WindowList
                                                oXJBWL.AddRange(oFieldMull.LeftWindows)
                                                oXJBWL.AddRange(oFieldMull.RightWindows)
                                                oXJBWL.AddRange(oFieldMull.TopWindows)
                                                oXJBWL.AddRange(oFieldMull.BottomWindows)

                                                Dim oWL_FullJambs As New WindowList
                                                Dim oWL_BasicJambs As New WindowList
                                                For Each oW As AWindow In oXJBWL
                                                    ' Both answers are read from each window's own
                                                    ' "Unit" group, and "" is used when there is no
                                                    ' value.
                                                    Dim Operation = CommonConstants.GetQuestionCurrentBackEndValue(oW, "Unit", "Operation", True, "")
                                                    Dim FrameType = CommonConstants.GetQuestionCurrentBackEndValue(oW, "Unit", "Frame Type", True, "")
                                                    ' In VB, And binds tighter than Or. So a window
                                                    ' counts as full jamb when it is Inswing and is
                                                    ' either an exterior door, or a swinging door
                                                    ' transom whose frame type is "Sash Set". Every
                                                    ' other window counts as basic jamb.
                                                    If Operation = "Inswing" And (CC_IsExteriorDoor(oW) Or CC_IsSwingingDoorTransom(oW) And FrameType = "Sash Set") Then
                                                        oWL_FullJambs.Add(oW)
                                                    Else
                                                        oWL_BasicJambs.Add(oW)
                                                    End If
                                                Next
                                                'Now see if the lists contain both Full Jamb Windows and basic jamb windows
                                                If oWL_FullJambs.Count > 0 And oWL_BasicJambs.Count > 0 Then
                                                    ' For "No" and "Component Back-Order", a mixed full
                                                    ' and basic join is enough to flag the mull.
                                                    If sAllMulledUnitsCA = "No" Or sAllMulledUnitsCA = "Component Back-Order" Then
                                                        ShowLimitation = True
                                                    ElseIf sAllMulledUnitsCA = "Mixed (Apply Where Possible)" Then
                                                        ' For the Mixed answer, the mull is flagged only if
                                                        ' some basic-jamb neighbour belongs to an
                                                        ' extension-jamb list whose internal mulls include a
                                                        ' factory mull. The matching MullList is found
                                                        ' through the shared index WLCounter.
                                                        For Each oW As AWindow In oWL_BasicJambs
                                                            For WLCounter As Integer = 0 To oXJBWindowLists.Count - 1
                                                                If oXJBWindowLists.Item(WLCounter).Contains(oW) Then
                                                                    For Each oM As Mull In oSMGSideMulls.Item(WLCounter)
                                                                        If oM.MullType = MullTypes.FactoryApply Then
                                                                            ShowLimitation = True
                                                                        End If
                                                                        ' This Exit For and the two below it leave the three
                                                                        ' nested loops as soon as one factory mull is found.
                                                                        If ShowLimitation = True Then Exit For
                                                                    Next
                                                                End If
                                                                If ShowLimitation = True Then Exit For
                                                            Next
                                                            If ShowLimitation = True Then Exit For
                                                        Next
                                                    End If
                                                End If
                                            End If
                                            If ShowLimitation = True Then
                                                bReturnValue = True
                                                ' The message names the mull through its
                                                ' VisualIndicator twice. The limitation is soft, and
                                                ' the method goes on to the remaining field mulls.
                                                Me.AddWindowLimitation_Soft("Mulling Limitation: Mull " & oFieldMull.VisualIndicator & _
                                                ": Milenix recommends the use of a Field Mull when mulling full & basic jamb depth units together with loose extension jambs (for easier application of field applied extension jambs and for shipping purposes).  The availability and price of this assembly without a Field Mull at Mull " & oFieldMull.VisualIndicator & _
                                                " will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return bReturnValue
    End Function

    ''' <summary>
    ''' Every factory and field mull from ValidateApproval_GetAllFactoryFieldMulls is checked on its
    ''' own. A corner-option factory mull is flagged when any neighbour is outside the VistaLuxe
    ''' series and not a boxed corner. A non-corner field mull is flagged when any neighbour has a
    ''' corner field mull on its left or right and is not a boxed corner. The result is True if any
    ''' mull was flagged.
    ''' </summary>
    Private Function ValidateApproval_CornerUnitMulls(ByRef oCommon As AVSACommon) As Boolean
        Dim bFactoryMullApplicationRequired As Boolean = False
        'Run limitation on Corner Mulls 
        Dim oFullMullList As MullList = ValidateApproval_GetAllFactoryFieldMulls(oCommon)
        For Each oM As Mull In oFullMullList
            Dim oMullWindows As New WindowList

            ' Only the windows across the mull are used: top and bottom for horizontal mulls, left
            ' and right for vertical mulls. Any other orientation leaves the list empty, so that
            ' mull is never flagged.
            Select Case oM.MullOrientation
                Case MullOrientations.Horizontal
                    oMullWindows.AddRange(oM.TopWindows)
                    oMullWindows.AddRange(oM.BottomWindows)
                Case MullOrientations.Vertical
                    oMullWindows.AddRange(oM.LeftWindows)
                    oMullWindows.AddRange(oM.RightWindows)
            End Select
            ' A mull counts as a corner mull when the back-end name of its selected option
            ' contains "Corner". A mull with no selected option falls to the Else branch.
            If Not oM.SelectedMullOption Is Nothing AndAlso oM.SelectedMullOption.BackendName.Contains("Corner") Then
                If oM.MullType = MullTypes.FactoryApply Then
                    'Limitation should fire a Corner Factory Mull should be used
                    Dim bShowLimitation As Boolean = False
                    For Each oW As AWindow In oMullWindows
                        ' The series name is compared as an exact string, so one neighbour outside
                        ' "VistaLuxe Collection" that is not a boxed corner is enough.
                        If Not oW.SeriesName = "VistaLuxe Collection" And CC_IsBoxedCornerMull(oW) = False Then
                            bShowLimitation = True
                        End If
                    Next
                    If bShowLimitation = True Then
                        bFactoryMullApplicationRequired = True
                        Me.AddWindowLimitation_Soft("Mulling Limitation: Mull " & oM.VisualIndicator & _
                        ": Milenix recommends the use of a Factory Mull for this Corner Type.  The availability of this assembly with a Field Mull at Mull " & oM.VisualIndicator & _
                        " will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                    End If
                End If
            Else
                ' A non-corner mull is only checked here when it is field-applied. Non-corner
                ' factory mulls are never flagged.
                If oM.MullType = MullTypes.FieldApply Then
                    Dim bShowLimitation As Boolean = False
                    For Each oW As AWindow In oMullWindows
                        ' Or and And are mixed here, but the brackets make the corner test on
                        ' either side required together with the non-boxed test.
                        If (CC_IsCornerOnLeftSide_FieldMull(oW) Or CC_IsCornerOnRightSide_FieldMull(oW)) And CC_IsBoxedCornerMull(oW) = False Then
                            bShowLimitation = True
                        End If
                    Next
                    If bShowLimitation = True Then
                        bFactoryMullApplicationRequired = True
                        Me.AddWindowLimitation_Soft("Mulling Limitation: Mull " & oM.VisualIndicator & _
                        ": Milenix recommends the use of a Field Mull based on the location of other Corner Field Mulls in the assembly.  The availability and price of this assembly without a Field Mull at Mull " & oM.VisualIndicator & _
                        " will not be guaranteed until reviewed and approved by Milenix.", oCommon)
                    End If
                End If
            End If
        Next
        Return bFactoryMullApplicationRequired
    End Function

    ''' <summary>
    ''' Returns the mulls present in both lists, compared by reference, keeping only field- or
    ''' factory-applied ones. For each pair of list items that are the same object, the mull is
    ''' added once, so duplicates in the inputs give repeated entries, and an empty input gives an
    ''' empty list.
    ''' </summary>
    Private Function ReturnConnectedMulls(ByVal oMullList1 As MullList, ByVal oMullList2 As MullList) As MullList
        Dim oMullList As New MullList
        For Each oFMull As Mull In oMullList1
            For Each oFMull2 As Mull In oMullList2
                If oFMull Is oFMull2 Then
                    If oFMull.MullType = MullTypes.FieldApply Or oFMull.MullType = MullTypes.FactoryApply Then
                        oMullList.Add(oFMull)
                    End If
                End If
            Next
        Next
        Return oMullList
    End Function

    ''' <summary>
    ''' Builds the group of windows reachable from oW by shared factory mulls, using only windows in
    ''' oWindowList. When oW is not in that list, the result is empty.
    ''' </summary>
    Private Function CreateFactoryMullWindowList(ByVal oWindowList As WindowList, ByVal oW As Window, Optional bIncludeCornerMulls As Boolean = True) As WindowList
        Dim oTempWList As New WindowList
        Dim ourWIsFound = False
        For Each oWin As Window In oWindowList
            ' Every entry that is the same object as oW is added, so oW is added once for each
            ' time it appears in the input.
            If oWin Is oW Then
                ourWIsFound = True
                oTempWList.Add(oWin)
            End If
        Next
        If ourWIsFound = True Then
            ' Running up to Count passes lets chains grow in any list order. For A–B–C listed as
            ' C, B, A and seeded with A, pass one adds B (C does not touch A yet), and pass two
            ' adds C through B.
            For Loop1 As Integer = 0 To oWindowList.Count - 1
                For Each oWin As Window In oWindowList
                    Dim WasItFound As Boolean = False
                    For loop2 As Integer = 0 To oTempWList.Count - 1
                        If oWin Is oTempWList(loop2) Then
                            WasItFound = True
                            Exit For
                        End If
                    Next
                    If WasItFound = False Then
                        ' bIncludeCornerMulls is passed down, so corner-option factory mulls can
                        ' be left out as links.
                        If ShouldWindowBePartofList(oTempWList, oWin, bIncludeCornerMulls) = True Then
                            oTempWList.Add(oWin)
                        End If
                    End If
                Next
            Next
        End If
        Return oTempWList
    End Function

    ''' <summary>
    ''' Returns True as soon as oW shares a qualifying mull with any window already in the list, on
    ''' a matched pair of opposite edges.
    ''' </summary>
    Private Function ShouldWindowBePartofList(ByVal oWList As WindowList, ByVal oW As Window, ByVal bIncludeCornerMulls As Boolean) As Boolean
        For Each oWindow As Window In oWList
            If VerifyCommonMull(oWindow.LeftMulls, oW.RightMulls, "FactoryMull", bIncludeCornerMulls) = True Then
                Return True
            ElseIf VerifyCommonMull(oWindow.RightMulls, oW.LeftMulls, "FactoryMull", bIncludeCornerMulls) = True Then
                Return True
            ElseIf VerifyCommonMull(oWindow.TopMulls, oW.BottomMulls, "FactoryMull", bIncludeCornerMulls) = True Then
                Return True
            ElseIf VerifyCommonMull(oWindow.BottomMulls, oW.TopMulls, "FactoryMull", bIncludeCornerMulls) = True Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Looks for one mull object that appears in both lists. The mull's type is compared as text by
    ''' converting the enum to its member name, against strMullOption. When bIncludeCornerMulls is
    ''' False, a shared mull whose selected option name contains "Corner" is skipped, and the search
    ''' goes on.
    ''' </summary>
    Private Function VerifyCommonMull(ByVal oMullList1 As MullList, ByVal oMullList2 As MullList, ByVal strMullOption As String, Optional bIncludeCornerMulls As Boolean = True) As Boolean
        For Each oM1 As Mull In oMullList1
            For Each oM2 As Mull In oMullList2
                If oM1 Is oM2 Then
                    If oM1.MullType.ToString = strMullOption Then
                        If bIncludeCornerMulls = False Then
                            If Not oM1.SelectedMullOption Is Nothing AndAlso oM1.SelectedMullOption.BackendName.Contains("Corner") Then
                                ' This continues the inner loop, so other shared mulls in the
                                ' lists can still match.
                                Continue For
                            End If
                        End If
                        Return True
                    End If
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns through the ByRef arguments the width and height of the box around all windows,
    ''' measured from the smallest start to the largest start plus size. For windows at X 0 with
    ''' width 30 and at X 30 with width 40, the width is 70 - 0 = 70.
    ''' </summary>
    Private Sub GetTotalWindowListWidthHeight(ByVal oWList As WindowList, ByRef sWidth As Single, ByRef sHeight As Single)
        Dim sFullListWidth As Single = 0
        Dim sFullListHeight As Single = 0
        ' The ±9999 start values are replaced by the first window. With an empty list they stay as
        ' they are, so the width and height returned are -19998.
        Dim sLowestX As Single = 9999
        Dim sHighestX As Single = -9999
        Dim sLowestY As Single = 9999
        Dim sHighestY As Single = -9999
        For Each oW As Window In oWList
            If sLowestX > oW.StartX Then
                sLowestX = oW.StartX
            End If
            If sLowestY > oW.StartY Then
                sLowestY = oW.StartY
            End If
            If sHighestX < oW.StartX + oW.Width Then
                sHighestX = oW.StartX + oW.Width
            End If
            If sHighestY < oW.StartY + oW.Height Then
                sHighestY = oW.StartY + oW.Height
            End If
        Next
        sFullListWidth = sHighestX - sLowestX
        sFullListHeight = sHighestY - sLowestY
        sWidth = sFullListWidth
        sHeight = sFullListHeight
    End Sub

    ''' <summary>
    ''' Appends matches to the list passed in and returns that same list. A matching subunit is not
    ''' searched further, so only the first match along each branch is collected, and non-matching
    ''' subunits are searched recursively.
    ''' </summary>
    Private Function GetAllSubunitsFromWindowByType(ByVal oWindow As AWindow, ByVal SubUnitType As SubUnitTypes, ByVal oSubUnitList As WindowList) As WindowList
        For Each oSubUnit As AWindow In oWindow.SubUnits
            If oSubUnit.SubUnitType = SubUnitType Then
                oSubUnitList.Add(oSubUnit)
            Else
                GetAllSubunitsFromWindowByType(oSubUnit, SubUnitType, oSubUnitList)
            End If
        Next
        Return oSubUnitList
    End Function

    ''' <summary>
    ''' Passes every question in the wrapping groups, and every window with its nested subunits, to
    ''' the per-question overload.
    ''' </summary>
    Private Sub ValidateFreeTextQuestions(ByVal Common As VSACommon)
        For Each oW As AWindow In Common.Windows
            ValidateFreeTextQuestions(Common, oW)
        Next
        For Each oQuestGroup As QuestionGroup In Common.WrappingQuestionGroups
            For Each oQ As Question In oQuestGroup.Questions
                ValidateFreeTextQuestions(Common, oQ)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Sends this window's own questions first, then recurses through its subunits, so the whole
    ''' subunit tree is covered.
    ''' </summary>
    Private Sub ValidateFreeTextQuestions(ByVal Common As VSACommon, ByVal oWindow As AWindow)
        For Each oQuestGroup As QuestionGroup In oWindow.QuestionGroups
            For Each oQ As Question In oQuestGroup.Questions
                ValidateFreeTextQuestions(Common, oQ)
            Next
        Next
        For Each oSubUnit As AWindow In oWindow.SubUnits
            ValidateFreeTextQuestions(Common, oSubUnit)
        Next
    End Sub
End Class
