' Assigns human-readable visual indicator strings to the units, panels, glass, window sets and
' mulls of one window group, and writes each unit's labels into its "Unit Designation" and "Frame
' Designation" questions. The public routine runs four passes in a fixed order. First it numbers
' units inside factory/field mull lists. Next it labels panels and glass from those unit
' indicators. Then it joins unit indicators into window-set and mull strings. The later passes
' read the VisualIndicator values written by earlier ones, so the order matters. A recursive
' helper labels the nested subunits of a panel, and a small converter turns sublist numbers into
' letters.
Imports ZALDETIA.Debug
Imports WeltaRia
Imports ZALDETIA.Documents.StiDoc
Imports WeltaRia.PKLibrary.CommonConstants
Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic

#Region "Code On Milenix's Behalf"

    ''' <summary>
    ''' Only windows reached through WindowSets and seeded by mullWindowGroups get a unit
    ''' designation. Any other window keeps whatever VisualIndicator it already had, and the later
    ''' passes build on that value.
    ''' </summary>
    Public Sub SetVisualIndicators_Milenix(ByVal oAWindowGroup As AWindowGroup)
        ' Flat list in window-set order. This order later fixes the position of each window inside
        ' a frame-group list, and so the second number of the Frame Designation.
        Dim oGroupAllWindows As New WindowList
        For Each oAWindowset As AWindowset In oAWindowGroup.WindowSets
            For Each oWindow As Window In oAWindowset.Windows
                oGroupAllWindows.Add(oWindow)
            Next
        Next

        ' Stays an empty collection when the group has no windows. Frame groups are fetched only
        ' for the first window and then reused for every window in the group.
        Dim oGroupFrameGroups As New FrameGroupCollection
        If oGroupAllWindows.Count > 0 Then
            oGroupFrameGroups = CSSharedFunctions.GetCommonFrameGroups(oGroupAllWindows(0))
        End If

        'Determine all "Factory Mulls" and "Field Mulls"
        Dim oFactoryFieldMulls As New List(Of WindowList)
        ' Records every window already placed in a factory/field list, so a later mull window
        ' group whose first window is already covered adds no duplicate list. A list's position in
        ' oFactoryFieldMulls becomes the leading number of each unit's indicator.
        Dim oAllFactoryFieldMullWindows As New WindowList
        For Each MullWindowGroup As MullWindowGroups In oAWindowGroup.mullWindowGroups
            ' Only the first window of each mull window group seeds a list.
            Dim oAWindow As AWindow = MullWindowGroup.Windows(0)
            If Not oAWindow Is Nothing Then
                Dim bIsAWindowAddedToNewWindowList As Boolean = False
                For Each oAddedMullWindow As AWindow In oAllFactoryFieldMullWindows
                    ' Compares by reference with Is, so two distinct objects with equal data count
                    ' as different windows.
                    If oAddedMullWindow Is oAWindow Then
                        bIsAWindowAddedToNewWindowList = True
                        Exit For
                    End If
                Next
                If Not bIsAWindowAddedToNewWindowList Then 'This AWindow has not been added to oAllFactoryFieldMullWindows. This must be the first MullWindowGroup with this AWindow which is where we will make a new WindowList.
                    Dim oNewWindowList As WindowList = CreateWindowList(oGroupAllWindows, oAWindow, "FactoryOrFieldMull")
                    oAllFactoryFieldMullWindows.AddRange(oNewWindowList)
                    oFactoryFieldMulls.Add(oNewWindowList)
                End If
            End If
        Next

        'Get window lists for all other mulls that are not factory mulls.
        For iFFMullIndex = 0 To oFactoryFieldMulls.Count - 1 'start at index 1 if we are accounting for Left Wall Diamond
            ' Each pass of this loop handles one factory/field list and labels all of its units.
            If Not oFactoryFieldMulls(iFFMullIndex) Is Nothing Then
                Dim oCurMullWindowSets As New List(Of WindowList)

                ''1***
                'Create a list of mull lists for all windows not in the base window.
                'Note that the base window should be index 0 of oFactoryFieldMulls

                For Each oWin As AWindow In oFactoryFieldMulls(iFFMullIndex)
                    ' Reset for every window so the duplicate scan below starts fresh.
                    Dim bIsWindowDoneAlready As Boolean = False

                    'Check to make sure this window hasn't already been evaluated
                    For Each oAddedMullWindows As WindowList In oCurMullWindowSets
                        For Each oAddedWin As AWindow In oAddedMullWindows
                            If oAddedWin Is oWin Then
                                bIsWindowDoneAlready = True
                                Exit For
                            End If
                        Next
                        ' The inner Exit For leaves only the window loop, so this second exit is
                        ' needed to stop scanning the remaining sublists.
                        If bIsWindowDoneAlready Then Exit For
                    Next

                    'Evaluate window if it is not already done
                    If Not bIsWindowDoneAlready Then
                        'Create a mull list for this window
                        Dim newMullList As WindowList = CreateWindowList(oFactoryFieldMulls(iFFMullIndex), oWin, "FactoryMull")
                        'add window list to window list list
                        oCurMullWindowSets.Add(newMullList)
                    End If
                Next


                ''2***
                'Create one window list out of all the window lists created off of this window
                Dim oAllSameFrameGroupWindows As New List(Of WindowList)

                'Add grouped window lists based on preexisting frame groups
                For Each oCurWin As AWindow In oFactoryFieldMulls(iFFMullIndex)
                    ' A window may already sit in a frame-group list built for an earlier window,
                    ' including one from another factory/field list.
                    Dim bIsWindowDoneAlready As Boolean = False

                    'Check to make sure this window hasn't already been evaluated
                    For Each oAddedWindowLists In oAllSameFrameGroupWindows
                        If oAddedWindowLists.Contains(oCurWin) Then
                            bIsWindowDoneAlready = True
                            Exit For
                        End If
                    Next

                    'Evaluate window if it is not already done
                    If Not bIsWindowDoneAlready Then
                        'check oFactoryFieldMulls(iFFMullIndex)(0)'s frame group collection (all frame groups that have this window) 
                        'to see if any of them contain oCurWin.
                        'If so, make a new window list that matches such, add to allSameFrameGroupWindows,
                        'and mark ALL windows contained in the found Frame Group to bdone
                        If Not oGroupFrameGroups Is Nothing AndAlso oGroupFrameGroups.Count > 0 Then
                            ' Because of the Exit For below, only the first frame group containing
                            ' the window is used.
                            For Each oFrameGroup As FrameGroup In oGroupFrameGroups
                                If Not oFrameGroup.WIDs Is Nothing AndAlso oFrameGroup.WIDs.Count > 0 AndAlso oFrameGroup.WIDs.Contains(oCurWin) Then
                                    'check to see if any of the found frame group's windows belong to the same unit
                                    'REQUIREMENT: The base unit is always FIRST in its respective window list
                                    'YES - Create a window list with all windows that have this Frame Group
                                    'and mark all windows in this Frame Group to bDone
                                    Dim oNewWindowList As New WindowList
                                    ' Iterates oGroupAllWindows rather than WIDs, so members keep
                                    ' window-set order. The list can also include windows outside
                                    ' the current factory/field list.
                                    For Each oAddedWin As AWindow In oGroupAllWindows
                                        If oFrameGroup.WIDs.Contains(oAddedWin) Then
                                            oNewWindowList.Add(oAddedWin)
                                        End If
                                    Next
                                    'Add the window list to the list of factory/field mull window lists
                                    oAllSameFrameGroupWindows.Add(oNewWindowList)
                                    bIsWindowDoneAlready = True
                                    Exit For
                                End If
                            Next
                        End If
                        'set window to bdone if not already
                        If Not bIsWindowDoneAlready Then
                            ' A window in no frame group gets a list of its own, so its Frame
                            ' Designation ends in ".1".
                            Dim oNewWindowList As New WindowList
                            oNewWindowList.Add(oCurWin)
                            oAllSameFrameGroupWindows.Add(oNewWindowList)
                            bIsWindowDoneAlready = True
                        End If
                    End If
                Next

                'oAllSameFrameGroupWindows now contains a list of window list lists. Each window list list is associated 
                'to a single base unit for factory or field mulling.
                For iUnitIndex = 0 To oFactoryFieldMulls(iFFMullIndex).Count - 1
                    If Not oFactoryFieldMulls(iFFMullIndex)(iUnitIndex) Is Nothing Then

                        'Set indicators
                        Dim sCurMullIndex As String = ""
                        ' A letter is added only when the list split into more than one sublist. A
                        ' list with a single sublist gets a plain number.
                        If oCurMullWindowSets.Count > 1 Then
                            Dim curMulls As Integer = 0
                            Dim bFound As Boolean = False
                            For Each CurMullList As WindowList In oCurMullWindowSets
                                ' 1-based position of the sublist holding this unit. If no sublist
                                ' holds it, the counter ends at the sublist count.
                                curMulls = curMulls + 1
                                For Each CurWin As AWindow In CurMullList
                                    If CurWin Is oFactoryFieldMulls(iFFMullIndex)(iUnitIndex) Then
                                        bFound = True
                                        Exit For
                                    End If
                                Next
                                If bFound = True Then Exit For
                            Next
                            ' Example: unit found in the second sublist gives "B".
                            sCurMullIndex = ConvertNumberToLetter(curMulls)
                        End If

                        Dim sCurFrameIndex As String = ""

                        ' Frame Designation is "frame list number.position in that list", both
                        ' 1-based. It stays empty if the unit is in no frame list.
                        If oAllSameFrameGroupWindows.Count > 0 Then
                            Dim curFrame As Integer = 0
                            Dim curWin As Integer = 0
                            Dim bFound As Boolean = False
                            For Each CurMullList As WindowList In oAllSameFrameGroupWindows
                                curFrame = curFrame + 1
                                curWin = 0
                                For Each oListWin As AWindow In CurMullList
                                    curWin = curWin + 1
                                    If oListWin Is oFactoryFieldMulls(iFFMullIndex)(iUnitIndex) Then
                                        bFound = True
                                        ' Example: third frame list, second window in it gives
                                        ' "3.2".
                                        sCurFrameIndex = curFrame & "." & curWin
                                        Exit For
                                    End If
                                Next
                                If bFound = True Then Exit For
                            Next
                        End If

                        ' Example: iFFMullIndex 1, letter "B", iUnitIndex 2 gives "2B.3"; with no
                        ' letter it gives "2.3".
                        oFactoryFieldMulls(iFFMullIndex)(iUnitIndex).VisualIndicator = (iFFMullIndex + 1) & sCurMullIndex & "." & (iUnitIndex + 1)
                        ' Both question lookups are checked for Nothing before writing, so units
                        ' lacking the "Unit" group or either question are skipped silently.
                        If Not oFactoryFieldMulls(iFFMullIndex)(iUnitIndex).QuestionGroups("Unit") Is Nothing Then
                            If Not oFactoryFieldMulls(iFFMullIndex)(iUnitIndex).QuestionGroups("Unit").Questions("Unit Designation") Is Nothing Then
                                oFactoryFieldMulls(iFFMullIndex)(iUnitIndex).QuestionGroups("Unit").Questions("Unit Designation").CurrentStringValue = oFactoryFieldMulls(iFFMullIndex)(iUnitIndex).VisualIndicator
                            End If
                        End If
                        If Not oFactoryFieldMulls(iFFMullIndex)(iUnitIndex).QuestionGroups("Unit") Is Nothing Then
                            If Not oFactoryFieldMulls(iFFMullIndex)(iUnitIndex).QuestionGroups("Unit").Questions("Frame Designation") Is Nothing Then
                                oFactoryFieldMulls(iFFMullIndex)(iUnitIndex).QuestionGroups("Unit").Questions("Frame Designation").CurrentStringValue = sCurFrameIndex
                            End If
                        End If
                    End If
                Next
            End If
        Next

        ' Second pass. It relies on the unit indicators set above, because every panel and glass
        ' label starts with its window's VisualIndicator.
        For Each oAWindowset As AWindowset In oAWindowGroup.WindowSets
            For Each oAWindow As AWindow In oAWindowset.Windows
                Dim iPanelCount As Integer = 0
                ' Each base-type subunit counts as one panel, numbered from 1 in the order
                ' GetByType returns them.
                For Each oSlab As AWindow In oAWindow.SubUnits.GetByType(SubUnitTypes.BaseType)
                    iPanelCount = iPanelCount + 1
                    If CSSharedFunctions.CC_IsUserOnDevServer(oAWindow) = False Then
                        ' Labels every subunit returned for this slab with the window indicator,
                        ' the panel number and a position word.
                        For Each oSubUnit In CommonConstants.FindSubUnits(oSlab, "")
                            Dim sVisInd = oAWindow.VisualIndicator & ", Panel " & iPanelCount
                            Select Case oSubUnit.SubUnitName
                                Case "Left Stile"
                                    sVisInd = sVisInd & ", Left"
                                Case "Right Stile"
                                    sVisInd = sVisInd & ", Right"
                                Case "Head Rail"
                                    sVisInd = sVisInd & ", Top"
                                Case "Sill Rail"
                                    sVisInd = sVisInd & ", Bottom"
                                ' Stiles and rails share ordinal suffixes, so "Intermediate Stile
                                ' 2" and "Intermediate Rail 2" both end in ", 2nd".
                                Case "Intermediate Stile 1", "Intermediate Rail 1"
                                    sVisInd = sVisInd & ", 1st"
                                Case "Intermediate Stile 2", "Intermediate Rail 2"
                                    sVisInd = sVisInd & ", 2nd"
                                Case "Intermediate Stile 3", "Intermediate Rail 3"
                                    sVisInd = sVisInd & ", 3rd"
                                Case "Intermediate Stile 4", "Intermediate Rail 4"
                                    sVisInd = sVisInd & ", 4th"
                                Case Else
                                    ' Unlisted names just gain a trailing comma, e.g. "1A.2, Panel
                                    ' 1,".
                                    sVisInd = sVisInd & ","
                            End Select

                            oSubUnit.VisualIndicator = sVisInd
                        Next
                    Else
                        ' The slab label must be set before recursing, since the helper copies it
                        ' onto blinds, shutters, openings and unmatched subunits.
                        oSlab.VisualIndicator = oAWindow.VisualIndicator & ", Panel " & iPanelCount & ","
                        ' These counters reset for each slab but are passed ByRef through the
                        ' whole recursion. Glass, panel, row and column numbers therefore run
                        ' across the entire slab, not per parent.
                        Dim iGlass As Integer = 0
                        Dim iRow As Integer = 0
                        Dim iColumn As Integer = 0
                        Dim iWoodPanel As Integer = 0
                        For Each oW As AWindow In oSlab.SubUnits
                            ' The slab is passed as both slab and parent for its direct subunits.
                            SetVisualIndicators_Milenix_SR(oSlab, oSlab, oW, iRow, iColumn, iGlass, iWoodPanel)
                        Next
                    End If
                Next

                ' Glass is labeled directly only for windows with no base-type subunits.
                If iPanelCount = 0 Then
                    Dim bIsCustomUnit As Boolean = CSSharedFunctions.CC_IsCustomUnit(oAWindow)
                    Dim bIsOtherShape As Boolean = CSSharedFunctions.CC_IsOtherShape(oAWindow)
                    For Each oSubUnit In CommonConstants.FindSubUnits(oAWindow, "Glass")
                        Dim sNewGlassName As String = oAWindow.VisualIndicator
                        Dim sSubName = oSubUnit.SubUnitName
                        ' For a standard unit, a name not starting with "Glass " loses "Glass".
                        ' Example: "Glass" becomes "" and the label is "1.1,". "Glass 2" is kept,
                        ' gains a comma and gives "1.1, Glass 2,".
                        If sSubName.StartsWith("Glass ") = False And bIsCustomUnit = False And bIsOtherShape = False Then
                            sSubName = Trim(Replace(sSubName, "Glass", ""))
                        End If
                        If sSubName.StartsWith("Glass") Then sSubName = sSubName & ","
                        ' Custom or other-shape units use the subunit name alone, without the
                        ' window indicator and without the stripping above.
                        If (CSSharedFunctions.CC_IsCustomUnit(oAWindow) Or CSSharedFunctions.CC_IsOtherShape(oAWindow)) Then
                            sNewGlassName = sSubName
                        ElseIf sSubName <> "" Then
                            sNewGlassName = sNewGlassName & ", " & sSubName
                        Else
                            sNewGlassName = sNewGlassName & ","
                        End If
                        oSubUnit.VisualIndicator = sNewGlassName
                    Next
                End If
            Next
        Next

        ' Third pass: a window set's indicator is its windows' indicators joined by ", ", e.g.
        ' "1.1, 1.2".
        For Each oWindowset As AWindowset In oAWindowGroup.WindowSets
            Dim sWindowsetVisInd As String = ""
            For Each oWindow As AWindow In oWindowset.Windows
                If Not sWindowsetVisInd = "" Then sWindowsetVisInd = sWindowsetVisInd & ", "
                sWindowsetVisInd = sWindowsetVisInd & oWindow.VisualIndicator
            Next
            oWindowset.VisualIndicator = sWindowsetVisInd
        Next

        ' Declared outside the loop, so vertical and horizontal mulls are numbered independently,
        ' in the order of oAWindowGroup.mulls.
        Dim iVCount As Integer = 0
        Dim iHCount As Integer = 0

        For Each oMull As Mull In oAWindowGroup.mulls
            Dim sCurMullVisInd As String = ""

            Dim oLeftBottomList As New WindowList
            Dim oRightTopList As New WindowList
            ' A mull of any other orientation gets no prefix and two empty lists, so its indicator
            ' becomes " to ".
            If oMull.MullOrientation = MullOrientations.Vertical Then
                iVCount = iVCount + 1
                sCurMullVisInd = "V" & iVCount & ": "
                For Each oWindow As AWindow In oMull.LeftWindows
                    oLeftBottomList.Add(oWindow)
                Next

                For Each oWindow As AWindow In oMull.RightWindows
                    oRightTopList.Add(oWindow)
                Next
            ElseIf oMull.MullOrientation = MullOrientations.Horizontal Then
                iHCount = iHCount + 1
                sCurMullVisInd = "H" & iHCount & ": "

                For Each oWindow As AWindow In oMull.BottomWindows
                    oLeftBottomList.Add(oWindow)
                Next

                For Each oWindow As AWindow In oMull.TopWindows
                    oRightTopList.Add(oWindow)
                Next
            End If


            For Each oWindow As AWindow In oLeftBottomList
                ' Separators are decided by reference to the first element, so no comma precedes
                ' the first window.
                If oWindow IsNot oLeftBottomList(0) Then
                    sCurMullVisInd = sCurMullVisInd & ", "
                End If
                sCurMullVisInd = sCurMullVisInd & oWindow.VisualIndicator
            Next
            ' Example: a vertical mull gives "V1: 1.1, 1.2 to 1.3".
            sCurMullVisInd = sCurMullVisInd & " to "
            For Each oWindow As AWindow In oRightTopList
                If oWindow IsNot oRightTopList(0) Then
                    sCurMullVisInd = sCurMullVisInd & ", "
                End If
                sCurMullVisInd = sCurMullVisInd & oWindow.VisualIndicator
            Next
            oMull.VisualIndicator = sCurMullVisInd
        Next

    End Sub

    ''' <summary>
    ''' Depth-first labeling of a panel's subunit tree. oSlab stays fixed throughout, oParent is the
    ''' immediate parent whose indicator prefixes glass, panel, rail, stile and grid labels, and the
    ''' ByRef counters number items across the whole slab.
    ''' </summary>
    Private Sub SetVisualIndicators_Milenix_SR(ByVal oSlab As AWindow, ByVal oParent As AWindow, ByVal oW As AWindow, ByRef iRow As Integer, ByRef iColumn As Integer, ByRef iGlass As Integer, ByRef iWoodPanel As Integer)
        Select Case oW.SubUnitType
            ' Blinds and shutters take the slab label plus a side word after a space, e.g. "1.1,
            ' Panel 1, Left". Other names keep just the slab label.
            Case SubUnitTypes.BlindType, SubUnitTypes.ShutterType
                oW.VisualIndicator = oSlab.VisualIndicator
                Select Case oW.SubUnitName
                    Case "Left Stile"
                        oW.VisualIndicator = oW.VisualIndicator & " Left"
                    Case "Right Stile"
                        oW.VisualIndicator = oW.VisualIndicator & " Right"
                    Case "Head Rail"
                        oW.VisualIndicator = oW.VisualIndicator & " Top"
                    Case "Sill Rail"
                        oW.VisualIndicator = oW.VisualIndicator & " Bottom"
                End Select


            Case SubUnitTypes.Glass
                iGlass = iGlass + 1
                ' Example: parent "1.1, Panel 1," gives "1.1, Panel 1, (G1)" for the first glass
                ' in the slab.
                oW.VisualIndicator = oParent.VisualIndicator & " (G" & iGlass & ")"
            Case SubUnitTypes.Panel
                iWoodPanel = iWoodPanel + 1
                oW.VisualIndicator = oParent.VisualIndicator & " (P" & iWoodPanel & ")"
            Case SubUnitTypes.IntermediateRail
                ' The number comes from the name, not a counter: "Intermediate Rail 2" gives
                ' "(IR2)".
                oW.VisualIndicator = oParent.VisualIndicator & " (IR" & Trim(Replace(oW.SubUnitName, "Intermediate Rail", "")) & ")"
            Case SubUnitTypes.IntermediateStile
                oW.VisualIndicator = oParent.VisualIndicator & " (IS" & Trim(Replace(oW.SubUnitName, "Intermediate Stile", "")) & ")"
            Case SubUnitTypes.GridType
                ' "Opening" is tested first, so a name containing both "Opening" and "Row" takes
                ' the slab label and leaves the row counter unchanged.
                If oW.SubUnitName.Contains("Opening") Then
                    oW.VisualIndicator = oSlab.VisualIndicator
                ElseIf oW.SubUnitName.Contains("Row") Then
                    iRow = iRow + 1
                    oW.VisualIndicator = oParent.VisualIndicator & " Row " & iRow & ","
                ElseIf oW.SubUnitName.Contains("Column") Then
                    iColumn = iColumn + 1
                    oW.VisualIndicator = oParent.VisualIndicator & " Column " & iColumn & ","
                Else
                    oW.VisualIndicator = oParent.VisualIndicator
                End If
            Case Else
                oW.VisualIndicator = oSlab.VisualIndicator
        End Select
        ' Recurses with this node as the parent, so nested subunits extend this node's label while
        ' sharing the slab-wide counters.
        For Each oSub As AWindow In oW.SubUnits
            SetVisualIndicators_Milenix_SR(oSlab, oW, oSub, iRow, iColumn, iGlass, iWoodPanel)
        Next
    End Sub


    ''' <summary>
    ''' Converts a positive number to spreadsheet-style letters: 1 is "A", 26 is "Z", 27 is "AA".
    ''' </summary>
    Private Function ConvertNumberToLetter(ByVal iInteger As Integer) As String
        Dim sLetter As String = ""
        ' Zero or negative input returns an empty string.
        If iInteger > 0 Then
            Dim iTemp = iInteger
            While iTemp > 0
                ' Subtracting 1 first maps 1..26 onto 0..25, so there is no zero digit and 26
                ' becomes "Z" rather than carrying over.
                Dim iThisNumber As Integer = (iTemp - 1) Mod 26
                sLetter = Chr(iThisNumber + Asc("A")) & sLetter
                ' iTemp minus the digit always equals 26k+1, so the quotient is k plus 1/26, and
                ' CInt rounds it to k. Trace for 27: digit 0 gives "A", and 27/26 rounds to 1. For
                ' that 1, digit 0 gives "A", and 1/26 rounds to 0. The result is "AA".
                iTemp = CInt((iTemp - iThisNumber) / 26)
            End While
        End If
        Return sLetter

    End Function

#End Region

End Class
