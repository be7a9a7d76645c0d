' Collects the run of side-by-side units that share a sill-level part, starting from one unit and
' growing sideways. GetAlignedAtSillPartInfo asks GetAlignedAtSillPartInfo_IsUnitValid whether the
' starting unit takes the part at all. It then walks left and then right across mulls whose top is
' level with the current end unit, asking the same function whether each neighbour and the mull
' between them qualify. The same function recurses once with a " (Window)" part name, for
' inside-door cases that need the outswing status of the neighbouring run. Two helpers turn the
' resulting list into a comma-separated label and test whether any fixed mull joins two units of
' the list.
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Fills oWList with the starting unit and every qualifying neighbour in left-to-right order.
    ''' The mull outputs describe the outer edge of the run: on return oLeftMull and oRightMull hold
    ''' the mull examined in the last pass on that side, which is the pass that added nothing, or
    ''' Nothing if no mull qualified there. The flags say whether that edge mull itself was judged
    ''' valid.
    ''' </summary>
    Public Sub GetAlignedAtSillPartInfo(ByVal oWindow As AWindow, ByVal strWhichPart As String, ByRef oWList As WindowList, _
                                         ByRef oLeftMull As Mull, ByRef oRightMull As Mull, ByRef bLeftValid As Boolean, ByRef bRightValid As Boolean)
        ' All outputs are reset first, so a unit that fails the first check returns an empty list,
        ' Nothing mulls and False flags.
        oWList = New WindowList
        oLeftMull = Nothing
        oRightMull = Nothing
        bLeftValid = False
        bRightValid = False

        ' Called with no previous unit and no mull, the check only asks whether this unit takes
        ' the part on its own.
        If GetAlignedAtSillPartInfo_IsUnitValid(oWindow, Nothing, Nothing, strWhichPart, False) Then
            oWList.Add(oWindow)

            Dim nListBefore As Integer
            Dim oLWindow, oRWindow, oWindowLoop As AWindow
            Dim oMull As Mull

            'Add all of the windows to the left
            nListBefore = 0
            ' Repeats until a pass adds nothing. Each pass prepends at most one unit, so the loop
            ' ends when the leftmost unit has no qualifying left neighbour.
            Do Until nListBefore = oWList.Count
                nListBefore = oWList.Count
                ' Index 0 is always the current leftmost unit because neighbours are inserted at
                ' the front.
                oLWindow = oWList(0)

                'Left side
                oLeftMull = Nothing
                bLeftValid = False
                ' Picks the first left mull with a nonzero MullType whose StartY is level with or
                ' above the unit's StartY; the Exit For at the end stops after that first match.
                If oLWindow.LeftMulls.Count > 0 Then
                    For Each oMull In oLWindow.LeftMulls
                        If oMull.MullType Then
                            If SinglesAreEqual(oMull.StartY, oLWindow.StartY) OrElse oMull.StartY < oLWindow.StartY Then
                                oLeftMull = oMull
                                bLeftValid = False

                                ' A neighbour is tried only when the mull starts exactly level
                                ' with the unit. A mull that starts higher is still recorded as
                                ' the edge mull, but nothing is added, so the walk ends there.
                                If SinglesAreEqual(oMull.StartY, oLWindow.StartY) Then
                                    For Each oWindowLoop In oMull.LeftWindows
                                        If SinglesAreEqual(oWindowLoop.StartY, oLWindow.StartY) Then
                                            ' Passes bLeftValid ByRef, so the mull verdict for
                                            ' this boundary comes back even when the neighbour is
                                            ' rejected. Only the first level window on the far
                                            ' side of the mull is tried; whether it is accepted or
                                            ' rejected, the inner loop stops.
                                            If Not GetAlignedAtSillPartInfo_IsUnitValid(oWindowLoop, oLWindow, oLeftMull, strWhichPart, bLeftValid) Then
                                                Exit For
                                            Else
                                                oWList.Insert(0, oWindowLoop)
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If

                                Exit For
                            End If
                        End If
                    Next
                End If
            Loop
            'End of do until loop

            'Add all of the windows to the right
            nListBefore = 0
            ' Mirror of the left walk. The list grows at the end, so its last element is always
            ' the current rightmost unit.
            Do Until nListBefore = oWList.Count
                nListBefore = oWList.Count
                oRWindow = oWList(oWList.Count - 1)

                'Right side
                oRightMull = Nothing
                bRightValid = False
                If oRWindow.RightMulls.Count > 0 Then
                    For Each oMull In oRWindow.RightMulls
                        ' Only the first right mull is examined. A mull of type None ends the
                        ' scan, and the Exit For below ends it after any other mull, whether or
                        ' not that mull's StartY matched.
                        If oMull.MullType = MullTypes.vsaMullNone Then
                            Exit For
                        ElseIf SinglesAreEqual(oMull.StartY, oRWindow.StartY) OrElse oMull.StartY < oRWindow.StartY Then
                            oRightMull = oMull
                            bRightValid = False

                            ' As on the left, only an exactly level mull lets a neighbour be
                            ' tried. Example: a mull with StartY 10 beside a unit with StartY 10
                            ' is checked; one with StartY 8 becomes oRightMull without adding a
                            ' unit.
                            If SinglesAreEqual(oMull.StartY, oRWindow.StartY) Then
                                For Each oWindowLoop In oMull.RightWindows
                                    If SinglesAreEqual(oWindowLoop.StartY, oRWindow.StartY) Then
                                        ' A rejected neighbour leaves the list size unchanged, so
                                        ' the Do Until exits after this pass with bRightValid
                                        ' holding the mull verdict.
                                        If Not GetAlignedAtSillPartInfo_IsUnitValid(oWindowLoop, oRWindow, oRightMull, strWhichPart, bRightValid) Then
                                            Exit For
                                        Else
                                            oWList.Add(oWindowLoop)
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        Exit For
                    Next
                End If
            Loop
            'End of do until loop
        End If
    End Sub

    '***********************************************************************************************************************************
    Private Function GetAlignedAtSillPartInfo_IsUnitValid(ByVal oWindow As AWindow, ByVal oPreviousWindow As AWindow, ByVal oMull As Mull, ByVal strWhichPart As String, ByRef bIsMullValid As Boolean) As Boolean
        ' Decides whether oWindow takes strWhichPart and, when oPreviousWindow and oMull are
        ' given, whether the part carries across that mull. Two outputs are kept apart: the return
        ' value says the unit joins the run, and bIsMullValid says the mull between the two units
        ' is acceptable. Several branches set only one of the two. Both start False, so any part
        ' name not listed in the Select Case yields False/False.
        GetAlignedAtSillPartInfo_IsUnitValid = False
        bIsMullValid = False

        ' Gate for every part: the unit must be in the named series and be a complementary product
        ' or an exterior door, unless the part is "Handicap Sill", which skips this test. The Or
        ' applies to the whole And expression.
        Dim bWP As Boolean = (oWindow.SeriesName = "VistaLuxe Collection" _
            AndAlso (CC_IsComplementaryProducts(oWindow) Or CC_IsExteriorDoor(oWindow))) _
            Or strWhichPart = "Handicap Sill"

        If bWP Then
            ' The interior mull casing lookup stays an empty dictionary when the unit has no sub
            ' mull group, so later ContainsKey checks just fail rather than throwing.
            Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
            Dim dictInteriorMullCasing As New Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo)
            If oSMG IsNot Nothing Then
                dictInteriorMullCasing = GetInteriorMullCasingInfo(oSMG)
            End If

            ' Parallel lists hold each unit's attributes, with index 0 for oWindow and index 1 for
            ' oPreviousWindow. Index 1 exists only when a previous unit was passed in, so every
            ' branch reads index 1 only after testing oPreviousWindow.
            Dim lstIsDoor, lstIsWindowWithFloorSill, lstWithinVLN, lstIsInsideDoor, lstIsVL2_0 As List(Of Boolean)
            Dim lstMaterialTypeDP1, lstOperation, lstSeriesNames, lstSidelitesOperation As List(Of String)

            lstMaterialTypeDP1 = New List(Of String)
            lstIsDoor = New List(Of Boolean)
            lstIsWindowWithFloorSill = New List(Of Boolean)
            lstOperation = New List(Of String)
            lstSidelitesOperation = New List(Of String)
            lstSeriesNames = New List(Of String)
            lstIsInsideDoor = New List(Of Boolean)
            lstIsVL2_0 = New List(Of Boolean)
            lstWithinVLN = New List(Of Boolean)

            Dim nInx, nStart As Integer

            ' With a previous unit, nStart is 2 and the loop gathers attributes for both units;
            ' otherwise it runs once, for index 0 only.
            nStart = 1
            If oPreviousWindow IsNot Nothing Then
                nStart = 2
            End If

            For nInx = 0 To nStart - 1
                Dim oWindowLoop As AWindow = oWindow
                If nInx = 1 Then
                    oWindowLoop = oPreviousWindow
                End If

                ' The sill material is read from the parent wrapping rather than the unit, and
                ' defaults to an empty string.
                lstMaterialTypeDP1.Add(GetQuestionCurrentBackEndValue(oWindowLoop.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, ""))
                lstIsDoor.Add(CC_IsExteriorDoor(oWindowLoop))
                lstOperation.Add(GetQuestionCurrentBackEndValue(oWindowLoop, "Unit", "Operation", True, ""))
                lstSidelitesOperation.Add(GetQuestionCurrentBackEndValue(oWindowLoop, "Unit", "Sidelite Operation", True, ""))
                lstSeriesNames.Add(oWindowLoop.SeriesName)
                lstIsWindowWithFloorSill.Add(CC_IsWindowWithFloorSill(oWindowLoop))
                lstIsInsideDoor.Add(False)
                lstIsVL2_0.Add(CC_IsVistaLuxe2_0InswingSill(oWindowLoop))
                lstWithinVLN.Add(CC_IsComplementaryProducts(oWindowLoop) Or CC_IsVistaLuxeFloorSillToMatchComplementary(oWindowLoop))

                ' A door whose operation is Inswing but whose sidelites are "Fixed - Direct Set"
                ' is handled as Outswing by every part rule below.
                If lstIsDoor(nInx) = True And lstOperation(nInx) = "Inswing" And lstSidelitesOperation(nInx) = "Fixed - Direct Set" Then
                    lstOperation(nInx) = "Outswing"
                End If

                ' For windows with a floor sill, the floor sill answer overrides the material and
                ' operation. For example, an answer starting with "Match Aluminum" and containing
                ' "Outswing" gives material "Aluminum" and operation "Outswing".
                If lstIsWindowWithFloorSill(nInx) Then
                    Dim strFloorSill As String
                    strFloorSill = GetQuestionCurrentBackEndValue(oWindowLoop.ParentWrapping, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True, "")
                    If strFloorSill.StartsWith("Match Aluminum") Then
                        lstMaterialTypeDP1(nInx) = "Aluminum"
                    End If

                    If strFloorSill.Contains("Inswing") Then
                        lstOperation(nInx) = "Inswing"
                    ElseIf strFloorSill.Contains("Outswing") Then
                        lstOperation(nInx) = "Outswing"
                    End If
                End If

                ' Frac2Num turns the jamb depth answer into a number for the comparisons below.
                Dim strJambDepth As String = GetQuestionCurrentBackEndValue(oWindowLoop.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
                Dim nJambDepth As Single = Frac2Num(strJambDepth)
                Dim bDirectSet As Boolean = CC_IsVistaLuxeDirectSet(oWindowLoop)
                Dim bIsCasement As Boolean = CC_IsCasement(oWindowLoop)
                Dim bIsAwning As Boolean = CC_IsAwning(oWindowLoop)
                Dim strHinging As String = GetQuestionCurrentBackEndValue(oWindowLoop, "Unit", "Hinging", True, "")
                Dim strStopProfile As String = GetQuestionCurrentBackEndValue(oWindowLoop, "Unit", "Stop Profile", True, "")
                ' Casement or awning units with hinging "S" count as having the stop option,
                ' unless the named square stop profile is selected.
                Dim bStopOption As Boolean = (bIsCasement Or bIsAwning) And strHinging = "S" _
                    And Not strStopProfile = "Square (Match Marvel Operator)"

                ' And binds tighter than Or here. A non-floor-sill unit that is direct set or has
                ' the stop option qualifies for the threshold parts when jamb depth is at least
                ' the threshold value; the nosing parts qualify at exactly that depth, whatever
                ' the other conditions.
                If lstIsWindowWithFloorSill(nInx) = False And (bDirectSet Or bStopOption) _
                    And (strWhichPart = "Threshold" Or strWhichPart = "Threshold (Window)") And nJambDepth >= 4.5625 _
                    Or (strWhichPart = "Interior Sill Nosing" Or strWhichPart = "Interior Sill Nosing (Window)") And nJambDepth = 4.5625 Then
                    lstIsInsideDoor(nInx) = True
                    ' Any bottom mull of oWindow with a nonzero MullType cancels the inside-door
                    ' flag. The test is on oWindow even on the pass for the previous unit.
                    For Each oMullLoop As Mull In oWindow.BottomMulls
                        If oMullLoop.MullType Then
                            lstIsInsideDoor(nInx) = False
                        End If
                    Next
                End If
            Next nInx

            ' Each Case follows the same pattern: index 0 must qualify alone, the run starts there
            ' when there is no previous unit, and otherwise index 1 and the mull decide whether
            ' the unit and/or the mull is valid.
            Select Case strWhichPart
                Case "Example Part Type"
                    ' For this part both units must be doors. A vertical mull only marks the mull
                    ' valid; any other mull type adds the unit.
                    If lstIsDoor.Item(0) = True Then
                        If oPreviousWindow Is Nothing Then
                            GetAlignedAtSillPartInfo_IsUnitValid = True

                        ElseIf lstIsDoor.Item(1) = True Then
                            If oMull.MullType = MullTypes.vsaMullVertical Then
                                bIsMullValid = True
                            Else
                                GetAlignedAtSillPartInfo_IsUnitValid = True
                            End If

                        End If
                    End If

                Case "Sill Nosing"
                    ' The previous unit's operation must match this one before the floor sill,
                    ' interior casing and mull position rules are applied.
                    If lstIsDoor.Item(0) = True Or lstIsWindowWithFloorSill.Item(0) = True Then
                        If oPreviousWindow Is Nothing Then
                            GetAlignedAtSillPartInfo_IsUnitValid = True

                        ElseIf lstOperation.Item(1) = lstOperation.Item(0) Then
                            If lstIsWindowWithFloorSill.Item(0) = True And lstIsWindowWithFloorSill.Item(1) = True Then
                                If oMull.MullType = MullTypes.vsaMullVertical Then
                                    ' A vertical mull with no selected option, or with a steel
                                    ' stiffener option, never adds the unit. Only an interior
                                    ' casing whose text starts with "Basic" does.
                                    If oMull.SelectedMullOption Is Nothing Then
                                        'Do nothing here
                                    ElseIf oMull.SelectedMullOptionBackendName.Contains("Steel Stiffener") Then
                                        'Do nothing here
                                    ElseIf dictInteriorMullCasing.ContainsKey(oMull) _
                                        AndAlso dictInteriorMullCasing(oMull).ToString().StartsWith("Basic") Then
                                        GetAlignedAtSillPartInfo_IsUnitValid = True
                                    End If
                                End If
                            End If

                            ' When both units have the flagged inswing sill, the unit is added
                            ' regardless of the mull checks above.
                            If lstIsVL2_0(0) = True And lstIsVL2_0(1) = True Then
                                GetAlignedAtSillPartInfo_IsUnitValid = True
                            End If

                            Dim bIsLeft As Boolean = False
                            ' The mull counts as valid only when the previous unit lies to the
                            ' left. In the leftward walk the previous unit is on the right, so
                            ' that walk never sets it here.
                            bIsLeft = oPreviousWindow.StartX < oWindow.StartX

                            If bIsLeft Then
                                bIsMullValid = True
                            End If

                        ElseIf lstOperation.Item(1) = "Outswing" Then
                            bIsMullValid = True

                        End If
                    End If

                Case "Sill Frame Expander"
                    ' Both units need a floor sill, the lstWithinVLN flag and outswing operation;
                    ' no mull test is made.
                    If lstIsWindowWithFloorSill.Item(0) = True Then
                        If lstWithinVLN(0) = True And lstOperation(0) = "Outswing" Then
                            If oPreviousWindow Is Nothing Then
                                GetAlignedAtSillPartInfo_IsUnitValid = True
                            ElseIf lstIsWindowWithFloorSill.Item(1) = True Then
                                If lstWithinVLN(1) = True And lstOperation(1) = "Outswing" Then
                                    GetAlignedAtSillPartInfo_IsUnitValid = True
                                End If
                            End If
                        End If
                    End If

                Case "Handicap Sill"
                    If lstIsDoor.Item(0) = True Or lstIsWindowWithFloorSill.Item(0) = True Then
                        If oPreviousWindow Is Nothing Then
                            GetAlignedAtSillPartInfo_IsUnitValid = True

                        ElseIf lstIsDoor.Item(1) = True Or lstIsWindowWithFloorSill.Item(1) = True Then
                            ' A vertical mull between two doors or floor-sill windows only
                            ' validates the mull and does not add the unit.
                            If oMull.MullType = MullTypes.vsaMullVertical Then
                                bIsMullValid = True
                            Else
                                ' For other mulls, if either unit is in the named series without
                                ' the lstWithinVLN flag, the unit is added with the mull left
                                ' invalid. Otherwise the mull is marked valid and Exit Select
                                ' skips the line that would add the unit.
                                If lstSeriesNames(0) = "VistaLuxe Collection" AndAlso lstWithinVLN(0) = False Then
                                    'Do nothing here
                                ElseIf lstSeriesNames(1) = "VistaLuxe Collection" AndAlso lstWithinVLN(1) = False Then
                                    'Do nothing here
                                Else
                                    bIsMullValid = True
                                    Exit Select
                                End If
                                GetAlignedAtSillPartInfo_IsUnitValid = True
                            End If
                        End If
                    End If

                Case "Floor Sill Filler", "Accent Plus Floor Sill Filler"
                    ' Floor sill fillers need aluminium-based sill material on floor-sill windows
                    ' on both sides, plus a vertical mull with a "Basic" interior casing.
                    If lstIsWindowWithFloorSill.Item(0) = True And lstMaterialTypeDP1.Item(0).StartsWith("Aluminum") Then
                        If oPreviousWindow Is Nothing Then
                            GetAlignedAtSillPartInfo_IsUnitValid = True
                        ElseIf lstIsWindowWithFloorSill.Item(1) = True And lstMaterialTypeDP1.Item(1).StartsWith("Aluminum") Then
                            If oMull.MullType = MullTypes.vsaMullVertical Then
                                If oMull.SelectedMullOption Is Nothing Then
                                    'Do nothing here
                                ElseIf oMull.SelectedMullOptionBackendName.Contains("Steel Stiffener") Then
                                    'Do nothing here
                                ElseIf dictInteriorMullCasing.ContainsKey(oMull) _
                                    AndAlso dictInteriorMullCasing(oMull).ToString().StartsWith("Basic") Then
                                    GetAlignedAtSillPartInfo_IsUnitValid = True
                                End If
                            End If
                        End If
                    End If

                Case "Basic Sill", "Threshold Base", "Threshold Cap"
                    ' A door takes these parts only as the start of a run, since no branch handles
                    ' a door with a previous unit. Floor-sill windows can extend the run across a
                    ' qualifying vertical mull.
                    If lstMaterialTypeDP1.Item(0).StartsWith("Aluminum") And lstOperation.Item(0) = "Inswing" Then
                        If lstIsDoor.Item(0) = True Then
                            If oPreviousWindow Is Nothing Then
                                GetAlignedAtSillPartInfo_IsUnitValid = True
                            End If
                        ElseIf lstIsWindowWithFloorSill.Item(0) = True Then
                            If oPreviousWindow Is Nothing Then
                                GetAlignedAtSillPartInfo_IsUnitValid = True
                            ElseIf lstIsWindowWithFloorSill.Item(1) = True And lstMaterialTypeDP1.Item(1).StartsWith("Aluminum") _
                                And lstOperation.Item(1) = "Inswing" Then
                                If oMull.MullType = MullTypes.vsaMullVertical Then
                                    If oMull.SelectedMullOption Is Nothing Then
                                        'Do nothing here
                                    ElseIf oMull.SelectedMullOptionBackendName.Contains("Steel Stiffener") Then
                                        'Do nothing here
                                    ElseIf dictInteriorMullCasing.ContainsKey(oMull) _
                                        AndAlso dictInteriorMullCasing(oMull).ToString().StartsWith("Basic") Then
                                        GetAlignedAtSillPartInfo_IsUnitValid = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                Case "Door Sill Filler", "Floor Sill Extension Jamb", "Floor Sill Extension Jamb (Shallow)", "Floor Sill Extension Jamb Filler"
                    ' Same rule as the basic sill group, but doors are not accepted.
                    If lstMaterialTypeDP1.Item(0).StartsWith("Aluminum") And lstOperation.Item(0) = "Inswing" Then
                        If lstIsWindowWithFloorSill.Item(0) = True Then
                            If oPreviousWindow Is Nothing Then
                                GetAlignedAtSillPartInfo_IsUnitValid = True
                            ElseIf lstIsWindowWithFloorSill.Item(1) = True And lstMaterialTypeDP1.Item(1).StartsWith("Aluminum") _
                                And lstOperation.Item(1) = "Inswing" Then
                                If oMull.MullType = MullTypes.vsaMullVertical Then
                                    If oMull.SelectedMullOption Is Nothing Then
                                        'Do nothing here
                                    ElseIf oMull.SelectedMullOptionBackendName.Contains("Steel Stiffener") Then
                                        'Do nothing here
                                    ElseIf dictInteriorMullCasing.ContainsKey(oMull) _
                                        AndAlso dictInteriorMullCasing(oMull).ToString().StartsWith("Basic") Then
                                        GetAlignedAtSillPartInfo_IsUnitValid = True
                                        ' For the shallow extension jamb, a unit already accepted
                                        ' is rejected again when the interior mull casing answer
                                        ' is the size below.
                                        If strWhichPart = "Floor Sill Extension Jamb (Shallow)" Then
                                            Dim strInteriorMullSize As String = ""
                                            Dim quesInteriorCasing As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Interior Mull Casing")
                                            If quesInteriorCasing IsNot Nothing AndAlso quesInteriorCasing.Visible _
                                                AndAlso quesInteriorCasing.CurrentAnswer IsNot Nothing _
                                                AndAlso quesInteriorCasing.CurrentAnswer.Visible Then
                                                strInteriorMullSize = quesInteriorCasing.CurrentAnswer.DisplayName
                                            End If
                                            ' The display name is cut down to the bare size. For
                                            ' example, "Standard (1 11/16"")" becomes "1 11/16""".
                                            ' A hidden question or answer leaves an empty string,
                                            ' which never matches.
                                            strInteriorMullSize = Replace(strInteriorMullSize, "Standard (", "")
                                            strInteriorMullSize = Replace(strInteriorMullSize, ")", "")

                                            If strInteriorMullSize = "1 11/16""" Then
                                                GetAlignedAtSillPartInfo_IsUnitValid = False
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                Case "Sill Sub Base", "Bumper Sill"
                    ' Outswing aluminium sill parts for doors start a run only. Floor-sill windows
                    ' must lack the lstWithinVLN flag, the reverse of the base filler case below.
                    If lstMaterialTypeDP1.Item(0).StartsWith("Aluminum") And lstOperation.Item(0) = "Outswing" Then
                        If lstIsDoor.Item(0) = True Then
                            If oPreviousWindow Is Nothing Then
                                GetAlignedAtSillPartInfo_IsUnitValid = True
                            End If
                        ElseIf lstIsWindowWithFloorSill.Item(0) = True And lstWithinVLN(0) = False Then
                            If oPreviousWindow Is Nothing Then
                                GetAlignedAtSillPartInfo_IsUnitValid = True
                            ElseIf lstIsWindowWithFloorSill.Item(1) = True And lstMaterialTypeDP1.Item(1).StartsWith("Aluminum") _
                                And lstOperation.Item(1) = "Outswing" And lstWithinVLN(1) = False Then

                                If oMull.MullType = MullTypes.vsaMullVertical Then
                                    If oMull.SelectedMullOption Is Nothing Then
                                        'Do nothing here
                                    ElseIf oMull.SelectedMullOptionBackendName.Contains("Steel Stiffener") Then
                                        'Do nothing here
                                    ElseIf dictInteriorMullCasing.ContainsKey(oMull) _
                                        AndAlso dictInteriorMullCasing(oMull).ToString().StartsWith("Basic") Then
                                        GetAlignedAtSillPartInfo_IsUnitValid = True
                                    End If
                                End If
                            End If
                        End If

                    End If

                Case "Floor Sill Base Filler"
                    ' Requires the lstWithinVLN flag on both units, and otherwise mirrors the sub
                    ' base case.
                    If lstMaterialTypeDP1.Item(0).StartsWith("Aluminum") And lstOperation.Item(0) = "Outswing" And lstWithinVLN(0) = True Then
                        If lstIsWindowWithFloorSill.Item(0) = True Then
                            If oPreviousWindow Is Nothing Then
                                GetAlignedAtSillPartInfo_IsUnitValid = True
                            ElseIf lstIsWindowWithFloorSill.Item(1) = True And lstMaterialTypeDP1.Item(1).StartsWith("Aluminum") _
                                And lstOperation.Item(1) = "Outswing" And lstWithinVLN(1) = True Then

                                If oMull.MullType = MullTypes.vsaMullVertical Then
                                    If oMull.SelectedMullOption Is Nothing Then
                                        'Do nothing here
                                    ElseIf oMull.SelectedMullOptionBackendName.Contains("Steel Stiffener") Then
                                        'Do nothing here
                                    ElseIf dictInteriorMullCasing.ContainsKey(oMull) _
                                        AndAlso dictInteriorMullCasing(oMull).ToString().StartsWith("Basic") Then
                                        GetAlignedAtSillPartInfo_IsUnitValid = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                Case "Threshold", "Interior Sill Nosing"
                    ' Exact match on "Aluminum", unlike the StartsWith tests above. A floor-sill
                    ' window whose answer starts with "Match Aluminum" meets it through the
                    ' earlier override.
                    If lstMaterialTypeDP1.Item(0) = "Aluminum" Then
                        If (lstIsDoor.Item(0) = True Or lstIsWindowWithFloorSill.Item(0) = True) And lstOperation.Item(0) = "Outswing" Then
                            If oPreviousWindow Is Nothing Then
                                GetAlignedAtSillPartInfo_IsUnitValid = True
                            Else
                                ' Between two outswing units the mull must have a "Basic" interior
                                ' casing. If not, neither the unit nor the mull is valid.
                                If dictInteriorMullCasing.ContainsKey(oMull) _
                                    AndAlso dictInteriorMullCasing(oMull).ToString().StartsWith("Basic") Then

                                    ' Interior sill nosing carries across any such mull. A
                                    ' threshold additionally needs both units to be outswing
                                    ' floor-sill windows and a vertical mull with an option other
                                    ' than a steel stiffener.
                                    If strWhichPart = "Interior Sill Nosing" Then
                                        GetAlignedAtSillPartInfo_IsUnitValid = True
                                    ElseIf strWhichPart = "Threshold" Then
                                        If lstIsWindowWithFloorSill.Item(0) = True And lstIsWindowWithFloorSill.Item(1) = True _
                                            And lstOperation.Item(1) = "Outswing" Then

                                            If oMull.MullType = MullTypes.vsaMullVertical Then
                                                If oMull.SelectedMullOption Is Nothing Then
                                                    'Do nothing here
                                                ElseIf oMull.SelectedMullOptionBackendName.Contains("Steel Stiffener") Then
                                                    'Do nothing here
                                                Else
                                                    GetAlignedAtSillPartInfo_IsUnitValid = True
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' The mull is marked valid whenever the casing test passes,
                                    ' even when the threshold rules reject the unit.
                                    bIsMullValid = True
                                End If
                            End If

                        ElseIf (lstIsDoor.Item(0) = True Or lstIsWindowWithFloorSill.Item(0) = True) _
                            And lstOperation.Item(0) = "Inswing" And lstIsVL2_0.Item(0) = True Then

                            ' Inswing units with the flagged sill accept a casing starting with
                            ' "Basic" or "Full". Here only the nosing part adds the unit; a
                            ' threshold gets just the mull verdict.
                            If oPreviousWindow Is Nothing Then
                                GetAlignedAtSillPartInfo_IsUnitValid = True
                            Else
                                If dictInteriorMullCasing.ContainsKey(oMull) AndAlso (dictInteriorMullCasing(oMull).ToString().StartsWith("Basic") _
                                    Or dictInteriorMullCasing(oMull).ToString().StartsWith("Full")) Then

                                    If strWhichPart = "Interior Sill Nosing" Then
                                        GetAlignedAtSillPartInfo_IsUnitValid = True
                                    End If
                                    bIsMullValid = True
                                End If
                            End If
                        ElseIf lstIsInsideDoor.Item(0) = True Then
                            ' For an inside-door unit, the run of units that take the " (Window)"
                            ' form of the part is built with a nested call. Its mull outputs are
                            ' passed as discarded temporaries.
                            Dim lstWindowList As New WindowList
                            ' The nested call lands in the " (Window)" case below, which never
                            ' calls back, so the recursion is one level deep.
                            GetAlignedAtSillPartInfo(oWindow, strWhichPart & " (Window)", lstWindowList, Nothing, Nothing, False, False)
                            If lstWindowList.Count > 0 Then
                                Dim bIsOSOutswing As Boolean = False
                                For Each oWindowLoop As AWindow In lstWindowList
                                    Dim bIsExteriorDoor As Boolean
                                    Dim strOperation As String
                                    Dim strSidesOperatuion As String
                                    bIsExteriorDoor = CC_IsExteriorDoor(oWindowLoop)
                                    strOperation = GetQuestionCurrentBackEndValue(oWindowLoop, "Unit", "Operation", True, "")
                                    strSidesOperatuion = GetQuestionCurrentBackEndValue(oWindowLoop, "Unit", "Sidelite Operation", True, "")

                                    ' Applies the same Inswing-to-Outswing rule as the attribute
                                    ' loop, so an exterior door that is effectively outswing
                                    ' anywhere in that run qualifies this unit.
                                    If bIsExteriorDoor = True And strOperation = "Inswing" And strSidesOperatuion = "Fixed - Direct Set" Then
                                        strOperation = "Outswing"
                                    End If

                                    If bIsExteriorDoor = True And strOperation = "Outswing" Then
                                        bIsOSOutswing = True
                                        Exit For
                                    End If
                                Next
                                ' Once an outswing door is found, the same Basic casing rule as
                                ' the outswing branch decides between unit and mull.
                                If bIsOSOutswing = True Then
                                    If oPreviousWindow Is Nothing Then
                                        GetAlignedAtSillPartInfo_IsUnitValid = True
                                    Else
                                        If dictInteriorMullCasing.ContainsKey(oMull) _
                                            AndAlso dictInteriorMullCasing(oMull).ToString().StartsWith("Basic") Then

                                            If strWhichPart = "Interior Sill Nosing" Then
                                                GetAlignedAtSillPartInfo_IsUnitValid = True
                                            End If
                                            bIsMullValid = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                Case "Threshold (Window)", "Interior Sill Nosing (Window)"
                    ' The " (Window)" variants check index 0 only and never set the mull flag. An
                    ' aluminium outswing door or floor-sill window qualifies, or an inside-door
                    ' unit of any operation.
                    If lstMaterialTypeDP1.Item(0) = "Aluminum" Then
                        If (lstIsDoor.Item(0) = True Or lstIsWindowWithFloorSill.Item(0) = True) And lstOperation.Item(0) = "Outswing" Then
                            GetAlignedAtSillPartInfo_IsUnitValid = True
                        ElseIf lstIsInsideDoor.Item(0) = True Then
                            GetAlignedAtSillPartInfo_IsUnitValid = True
                        End If
                    End If
            End Select
        End If
    End Function


    '***********************************************************************************************************************************
    Private Function GetAlignedAtSillPartInfo_PartForUnits(ByVal oWList As WindowList) As String
        ' Joins the VisualIndicator of each unit in list order with ", ". For example, units A, B
        ' and C give "A, B, C", and a Nothing or empty list gives an empty string.
        GetAlignedAtSillPartInfo_PartForUnits = ""

        If oWList IsNot Nothing Then
            For Each oWindowLoop As AWindow In oWList
                If GetAlignedAtSillPartInfo_PartForUnits <> "" Then
                    GetAlignedAtSillPartInfo_PartForUnits = GetAlignedAtSillPartInfo_PartForUnits & ", "
                End If
                ' The separator is added before every entry except the first, detected by the
                ' result still being empty.
                GetAlignedAtSillPartInfo_PartForUnits = GetAlignedAtSillPartInfo_PartForUnits & oWindowLoop.VisualIndicator
            Next
        End If
    End Function

    '***********************************************************************************************************************************
    Private Function GetAlignedAtSillPartInfo_CheckIfWindowListContainsFieldMull(ByRef oWList As WindowList) As Boolean
        ' Returns True as soon as any unit in the list has a right mull of type Fixed that has, on
        ' its right side, a unit that is also in the list. Nothing or an empty list gives False.
        GetAlignedAtSillPartInfo_CheckIfWindowListContainsFieldMull = False
        If oWList IsNot Nothing Then
            For Each oWindowLoop As AWindow In oWList
                For Each nMull As Mull In oWindowLoop.RightMulls
                    ' Only right mulls are scanned. Every pair of adjacent units is still covered,
                    ' because the left unit of each pair is in the list.
                    If nMull.MullType = MullTypes.vsaMullFixed Then
                        For Each oWindowLook As AWindow In nMull.RightWindows
                            If oWList.Contains(oWindowLook) Then
                                GetAlignedAtSillPartInfo_CheckIfWindowListContainsFieldMull = True
                                Exit Function
                            End If
                        Next
                    End If
                Next
            Next
        End If
    End Function

End Class
