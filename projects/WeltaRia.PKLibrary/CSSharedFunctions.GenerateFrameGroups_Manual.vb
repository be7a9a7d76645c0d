Imports System.Math
Imports WeltaRia.DataAccess
Imports WeltaRia.Interface
Imports WeltaRia.MullTypes
Imports WeltaRia.WindowTypes
Imports WeltaRia.Windowset
Imports WeltaRia.Orientation
Imports WeltaRia.Panning
Imports WeltaRia.Hand
Imports WeltaRia.CommonLibrary.CommonConstants

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region " Frame Grouping "

#Region " Manual Frames "

#Region " Generation "

    ''' <summary>
    ''' Builds frame groups for every unit in oWindow's window group by seeding a group from
    ''' each unplaced unit, chaining same-named units to its right across qualifying mulls, then
    ''' splitting CS1- series by count and CS2- series by width. Outer segments are filled only
    ''' when bGenerateOuterSegments is True.
    ''' </summary>
    Private Shared Function GenerateFrameGroups_Manual(ByVal oWindow As AWindow, ByVal bGenerateOuterSegments As Boolean) As FrameGroupCollection

        ' Units of every windowset in the parent window group are gathered, so joins can cross
        ' windowsets. ParentWindowset and its ParentWindowGroup must be set.
        Dim genWindowList As WindowList = New WindowList

        For Each wset As AWindowset In oWindow.ParentWindowset.ParentWindowGroup.WindowSets
            For Each win As Window In wset.Windows
                genWindowList.Add(win)
            Next
        Next

        ' The order of this list decides which unit seeds each group and which units can
        ' chain, since joining only looks rightwards from units already placed.
        Dim pWidList = GenerateFrameGroups_Manual_CreateWindowList(genWindowList, oWindow, "FactoryOrFieldMull")

        If pWidList IsNot Nothing AndAlso pWidList.Count > 0 Then

            'verify there is a door in this window set
            Dim bDoorIsPresent As Boolean = False
            ' A door anywhere in the list, not just in oWindow's windowset, blocks CS1- and
            ' CS2- joining.
            For Each pWid As AWindow In pWidList
                If CC_IsDoor(pWid) Then bDoorIsPresent = True
            Next pWid

            Dim bDoorTransomExists As Boolean = False

            Dim framegroups As New FrameGroupCollection

            For Each pWid As AWindow In pWidList
                Dim bCanBeAdded As Boolean = True
                ' Seeds are matched by reference against every group built so far, including
                ' split pieces, so a unit already placed never seeds a second group.
                For Each g As FrameGroup In framegroups
                    For Each w As AWindow In g.WIDs
                        If w Is pWid Then bCanBeAdded = False
                    Next
                Next
                If bCanBeAdded Then
                    Dim newFG As New FrameGroup
                    newFG.WIDs.Add(pWid)
                    ' An empty product name skips joining, and the unit passes through as a
                    ' single group by the final Else below.
                    newFG.GroupName = GenerateFrameGroups_Manual_GetCommonFrameProductName(pWid)

                    If newFG.GroupName <> "" Then
                        ' With a door anywhere in the list, CS1- and CS2- seeds stay single
                        ' groups with no joining. Only other names enter the joining branch,
                        ' and of those only BOW- can actually join.
                        If (newFG.GroupName.ToString.StartsWith("CS1-") Or newFG.GroupName.ToString.StartsWith("CS2-")) And bDoorIsPresent Then
                            'don't add windows that would make the frame group not equal to CS1-[component] when a door is present in the window set
                        Else
                            ' Set once any seed reaches the joining branch, even when nothing
                            ' ends up joined. This flag alone decides whether any groups are
                            ' returned.
                            bDoorTransomExists = True

                            For Each pAW As AWindow In pWidList
                                ' Only units sharing the seed's product name are candidates.
                                ' The seed itself matches and is skipped by the check below.
                                If GenerateFrameGroups_Manual_GetCommonFrameProductName(pAW) = newFG.GroupName Then
                                    Dim bAWCanBeAdded As Boolean = False

                                    ' Here bAWCanBeAdded True means the unit is already placed
                                    ' and is skipped. A mull is searched for only when it
                                    ' stays False.
                                    If newFG.WIDs.Contains(pAW) Then
                                        bAWCanBeAdded = True
                                    End If

                                    'the window is not in the current framegroup so check if it has already been assigned to a framegroup
                                    If bAWCanBeAdded = False Then
                                        For Each FG As FrameGroup In framegroups
                                            If FG.WIDs.Contains(pAW) Then
                                                bAWCanBeAdded = True
                                                Exit For
                                            End If
                                        Next
                                    End If

                                    'ensure the window can be added to a mull
                                    If bAWCanBeAdded = False Then
                                        Dim bFoundCorrectMull As Boolean = False
                                        For Each sWIDinNewFG As Window In newFG.WIDs

                                            For Each mullA As Mull In pAW.LeftMulls
                                                For Each mullB As Mull In sWIDinNewFG.RightMulls
                                                    ' pAW joins only across a mull that is the very same
                                                    ' object as a right mull of a unit already in the
                                                    ' group, so units chain from left to right. The mull
                                                    ' must be a factory or field mull with the "Standard
                                                    ' Mull" option, and the tops must line up (equal
                                                    ' StartY). Widths must also match, but only for CS1-
                                                    ' names; CS2- and BOW- allow different widths.
                                                    ' Groups of any other name never join here.
                                                    If mullA Is mullB AndAlso _
                                                        mullA.MullType = MullTypes.FactoryOrFieldMull AndAlso _
                                                        (newFG.GroupName.ToString.StartsWith("CS1-") Or newFG.GroupName.ToString.StartsWith("CS2-") Or newFG.GroupName.ToString.StartsWith("BOW-")) AndAlso _
                                                        mullA.SelectedMullOption IsNot Nothing AndAlso _
                                                        mullA.SelectedMullOption.BackendName = "Standard Mull" AndAlso _
                                                        SinglesAreEqual(pAW.StartY, sWIDinNewFG.StartY) AndAlso _
                                                        (SinglesAreEqual(pAW.Width, sWIDinNewFG.Width) Or newFG.GroupName.ToString.StartsWith("CS2-") Or newFG.GroupName.ToString.StartsWith("BOW-")) _
                                                    Then

                                                        Dim bMeetsAllRequirements As Boolean = False
                                                        ' Rectangles join only with rectangles of equal
                                                        ' height. A rectangle beside a shaped unit never
                                                        ' joins.
                                                        If pAW.Shape = WindowTypes.Rectangle AndAlso _
                                                            sWIDinNewFG.Shape = WindowTypes.Rectangle AndAlso _
                                                            SinglesAreEqual(pAW.Height, sWIDinNewFG.Height) Then
                                                            'the two windows are both rectanles of equal height
                                                            bMeetsAllRequirements = True
                                                        ElseIf pAW.Shape <> WindowTypes.Rectangle AndAlso sWIDinNewFG.Shape <> WindowTypes.Rectangle AndAlso _
                                                                CC_RunQASizedBasedFiltering(pAW) AndAlso CC_RunQASizedBasedFiltering(sWIDinNewFG) Then
                                                            ' Shaped units must both pass
                                                            ' CC_RunQASizedBasedFiltering before any arc or
                                                            ' plumb line test.
                                                            Dim dMinimumRequiredArcAngle As Single = 15
                                                            If sWIDinNewFG.ParentWindowset IsNot Nothing AndAlso pAW.ParentWindowset IsNot Nothing Then
                                                                ' Units of the same windowset need only a qualifying
                                                                ' arc on sWIDinNewFG. Units of different windowsets
                                                                ' go through the plumb line test below instead.
                                                                If sWIDinNewFG.ParentWindowset Is pAW.ParentWindowset Then


                                                                    ' The arc test is skipped for a TripleA windowset
                                                                    ' two units wide, so such a pair never meets the
                                                                    ' requirements in the same-windowset case.
                                                                    If sWIDinNewFG.ParentWindowset.Shape <> WindowTypes.TripleA OrElse sWIDinNewFG.ParentWindowset.NumberWide <> 2 Then
                                                                        'this is a two door window set
                                                                        Dim bDoor_ACA_TopLeft15DegOrGreaterArcExists As Boolean = False
                                                                        ' Any exception while reading segments leaves the
                                                                        ' pair unjoined rather than failing the whole
                                                                        ' grouping.
                                                                        Try
                                                                            Dim segs As CompSegment() = SharedLibrary.CalcComLengthHelpers.GetConfigurationsCompSegs(New WindowList(New Window() {sWIDinNewFG}), False, True, True)
                                                                            If segs IsNot Nothing AndAlso segs.Count > 0 Then

                                                                                For Each compseg As CompSegment In segs
                                                                                    'look for a non-standard component with a arc angle greater than 15 degrees or a jamb component
                                                                                    If compseg.Orientation = Orientation.CurvePC Then
                                                                                        ' JoineryStartAngle is in radians, so it is
                                                                                        ' converted before comparing against the degree
                                                                                        ' threshold.
                                                                                        Dim dAngle As Single = ConvertRadiansToDegrees(compseg.JoineryStartAngle)
                                                                                        ' Accepts arc start angles from 15 to 165 degrees
                                                                                        ' inclusive, with SinglesAreEqual absorbing rounding
                                                                                        ' at both ends. 90 passes; 10 and 170 fail.
                                                                                        If SinglesAreEqual(dAngle, dMinimumRequiredArcAngle) Or SinglesAreEqual(dAngle, 180 - dMinimumRequiredArcAngle) Or _
                                                                                            (dAngle > dMinimumRequiredArcAngle And dAngle < 180 - dMinimumRequiredArcAngle) Then
                                                                                            bDoor_ACA_TopLeft15DegOrGreaterArcExists = True
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                            End If
                                                                        Catch exp As Exception
                                                                        End Try
                                                                        If bDoor_ACA_TopLeft15DegOrGreaterArcExists Then
                                                                            bMeetsAllRequirements = True
                                                                        End If

                                                                    End If
                                                                Else
                                                                    ' Any exception in the plumb line test leaves the
                                                                    ' pair unjoined rather than failing the whole
                                                                    ' grouping.
                                                                    Try
                                                                        Dim intNumOfPlumbLines As Integer = 0
                                                                        Dim segs2 As CompSegment()
                                                                        segs2 = SharedLibrary.CalcComLengthHelpers.GetConfigurationsCompSegs(New WindowList(New Window() {sWIDinNewFG}), False, True, True)
                                                                        If segs2 IsNot Nothing AndAlso segs2.Count > 0 Then
                                                                            Dim bSegCanBeAdded As Boolean = False
                                                                            For Each compseg As CompSegment In segs2
                                                                                'A single door bow transom now considers 2 or more plumb lines
                                                                                If compseg.Orientation = Orientation.LinePC Then
                                                                                    intNumOfPlumbLines += 1
                                                                                ElseIf compseg.Orientation = Orientation.CurvePC Then
                                                                                    Dim dAngle As Single = ConvertRadiansToDegrees(compseg.JoineryStartAngle)
                                                                                    If SinglesAreEqual(dAngle, dMinimumRequiredArcAngle) Or SinglesAreEqual(dAngle, 180 - dMinimumRequiredArcAngle) Or _
                                                                                        (dAngle > dMinimumRequiredArcAngle And dAngle < 180 - dMinimumRequiredArcAngle) Then
                                                                                        bSegCanBeAdded = True
                                                                                    End If
                                                                                End If
                                                                            Next
                                                                            ' sWIDinNewFG needs both a plumb line and a
                                                                            ' qualifying arc before pAW is examined at all.
                                                                            If intNumOfPlumbLines > 0 And bSegCanBeAdded Then
                                                                                'this checks if the plumb line count on the right is great than 0 and the first component is an arc
                                                                                'Leave this check at 15 degrees until Tracker 336 is fixed as the dividing line between the two different types of bow transoms

                                                                                'check that the Left window has a plumb line
                                                                                Dim intNumOfLeftPlumbLine As Integer = 0
                                                                                segs2 = SharedLibrary.CalcComLengthHelpers.GetConfigurationsCompSegs(New WindowList(New AWindow() {pAW}), False, True, True)
                                                                                If segs2 IsNot Nothing AndAlso segs2.Count > 0 Then
                                                                                    For Each compseg As CompSegment In segs2
                                                                                        'A single door bow transom now considers 2 or more plumb lines
                                                                                        If compseg.Orientation = Orientation.LinePC Then
                                                                                            intNumOfLeftPlumbLine += 1
                                                                                        End If
                                                                                    Next
                                                                                    If intNumOfLeftPlumbLine > 0 Then 'this checks if the plumb line count on the left is great than 0
                                                                                        'At this pont it has been determines that the component to the left and right both have plumb lines, now continue to see if they are joined line
                                                                                        Dim intNumOfJoinedPlumbLines As Integer = 0

                                                                                        Dim pAWList As AWindow() = New AWindow() {sWIDinNewFG, pAW}
                                                                                        ' The combined count is taken with
                                                                                        ' GetConfigurationsCompSegs_ADPTempWorkaround on a
                                                                                        ' list holding both units, with its last argument
                                                                                        ' False, unlike the single-unit counts above.
                                                                                        segs2 = GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(pAWList), False, True, False)     'As per Tracker 1145 
                                                                                        If segs2 IsNot Nothing AndAlso segs2.Count > 0 Then
                                                                                            For Each compseg As CompSegment In segs2
                                                                                                'A single door bow transom now considers 2 or more plumb lines
                                                                                                If compseg.Orientation = Orientation.LinePC Then
                                                                                                    intNumOfJoinedPlumbLines += 1
                                                                                                End If
                                                                                            Next

                                                                                        End If
                                                                                        ' The combined segment list of both units must have
                                                                                        ' exactly one plumb line fewer than the two counted
                                                                                        ' separately, meaning one plumb line on each side
                                                                                        ' merged across the mull. For example 2 on the left
                                                                                        ' and 1 on the right need 2 joined; 3 joined means
                                                                                        ' nothing merged and the pair is not joined.
                                                                                        If intNumOfJoinedPlumbLines > 0 Then
                                                                                            'if the left + right 2 polyline count is 1 less than the segment count of the combined line, this means that the line is join and can be added to a double door bow transom
                                                                                            If intNumOfLeftPlumbLine + intNumOfPlumbLines - 1 = intNumOfJoinedPlumbLines Then
                                                                                                '(101.3.0) Door transoms can now be made up of 1 component set
                                                                                                bMeetsAllRequirements = True
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                End If

                                                                            End If

                                                                        End If

                                                                    Catch exp As Exception

                                                                    End Try
                                                                End If

                                                            End If

                                                        End If

                                                        If bMeetsAllRequirements = True Then
                                                            ' The mull is stored just before the unit is added.
                                                            ' For a straight chain this keeps Mulls(i) between
                                                            ' WIDs(i) and WIDs(i + 1), and the splits below rely
                                                            ' on that order.
                                                            newFG.Mulls.Add(mullA)

                                                            bFoundCorrectMull = True
                                                            ' The first qualifying mull wins. This exit and the
                                                            ' two checks below leave all three loops, so a unit
                                                            ' is never added twice.
                                                            Exit For
                                                        End If

                                                    End If

                                                Next
                                                If bFoundCorrectMull Then
                                                    Exit For
                                                End If
                                            Next
                                            If bFoundCorrectMull Then
                                                Exit For
                                            End If
                                        Next

                                        If bFoundCorrectMull Then
                                            ' Adding pAW now lets later units in the same pass
                                            ' chain onto it. Each unit is visited once, so a
                                            ' unit lying right of one that joins later in the
                                            ' pass is not picked up, and the result depends on
                                            ' the order of pWidList.
                                            newFG.WIDs.Add(pAW)
                                        End If
                                    End If

                                End If
                            Next
                        End If
                    End If

                    ' Holds the groups produced from this seed. They are added to framegroups
                    ' only after splitting.
                    Dim frameProdutFunctionCollection As New FrameGroupCollection
                    Dim intWIcount As Integer = newFG.WIDs.Count
                    If intWIcount > 0 Then
                        If newFG.GroupName.ToString.StartsWith("CS1-") Then


                            ' CS1- series are split by unit count: 1 to 3 stay whole, 4
                            ' becomes 2+2, 5 becomes 1+3+1, 7 becomes 2+3+2 and 8 becomes
                            ' 3+2+3.
                            If intWIcount = 1 Or intWIcount = 2 Or intWIcount = 3 Then
                                'only one frame group is required to cover this configuration
                                frameProdutFunctionCollection.Add(newFG)
                            ElseIf intWIcount = 4 Then
                                'the first 4 windows will be broken up into two two window sets
                                Dim fgNewCS1_2_1 As New FrameGroup
                                fgNewCS1_2_1.GroupName = newFG.GroupName
                                fgNewCS1_2_1.WIDs.AddRange(New WindowList(New AWindow() {newFG.WIDs(0), newFG.WIDs(1)}))
                                ' Mulls are copied only when there is exactly one per joint;
                                ' otherwise the split groups get units but no mulls. The mull
                                ' at each cut point (here Mulls(1)) belongs to no group.
                                If newFG.Mulls.Count = newFG.WIDs.Count - 1 Then
                                    fgNewCS1_2_1.Mulls.AddRange(New MullList(New Mull() {newFG.Mulls(0)}))
                                End If
                                frameProdutFunctionCollection.Add(fgNewCS1_2_1)

                                Dim fgNewCS1_2_2 As New FrameGroup
                                fgNewCS1_2_2.GroupName = newFG.GroupName
                                fgNewCS1_2_2.WIDs.AddRange(New WindowList(New AWindow() {newFG.WIDs(2), newFG.WIDs(3)}))
                                If newFG.Mulls.Count = newFG.WIDs.Count - 1 Then
                                    fgNewCS1_2_2.Mulls.AddRange(New MullList(New Mull() {newFG.Mulls(2)}))
                                End If
                                frameProdutFunctionCollection.Add(fgNewCS1_2_2)
                            ElseIf intWIcount = 5 Then

                                Dim fgNewCS1_2_1 As New FrameGroup
                                fgNewCS1_2_1.GroupName = newFG.GroupName
                                fgNewCS1_2_1.WIDs.AddRange(New WindowList(New AWindow() {newFG.WIDs(0)}))
                                frameProdutFunctionCollection.Add(fgNewCS1_2_1)

                                Dim fgNewCS1_2_2 As New FrameGroup
                                fgNewCS1_2_2.GroupName = newFG.GroupName
                                fgNewCS1_2_2.WIDs.AddRange(New WindowList(New AWindow() {newFG.WIDs(1), newFG.WIDs(2), newFG.WIDs(3)}))
                                If newFG.Mulls.Count = newFG.WIDs.Count - 1 Then
                                    fgNewCS1_2_2.Mulls.AddRange(New MullList(New Mull() {newFG.Mulls(1), newFG.Mulls(2)}))
                                End If
                                frameProdutFunctionCollection.Add(fgNewCS1_2_2)

                                Dim fgNewCS1_2_3 As New FrameGroup
                                fgNewCS1_2_3.GroupName = newFG.GroupName
                                fgNewCS1_2_3.WIDs.AddRange(New WindowList(New AWindow() {newFG.WIDs(4)}))
                                frameProdutFunctionCollection.Add(fgNewCS1_2_3)

                            ElseIf intWIcount = 7 Then

                                Dim fgNewCS1_2_1 As New FrameGroup
                                fgNewCS1_2_1.GroupName = newFG.GroupName
                                fgNewCS1_2_1.WIDs.AddRange(New WindowList(New AWindow() {newFG.WIDs(0), newFG.WIDs(1)}))
                                If newFG.Mulls.Count = newFG.WIDs.Count - 1 Then
                                    fgNewCS1_2_1.Mulls.AddRange(New MullList(New Mull() {newFG.Mulls(0)}))
                                End If
                                frameProdutFunctionCollection.Add(fgNewCS1_2_1)

                                Dim fgNewCS1_2_2 As New FrameGroup
                                fgNewCS1_2_2.GroupName = newFG.GroupName
                                fgNewCS1_2_2.WIDs.AddRange(New WindowList(New AWindow() {newFG.WIDs(2), newFG.WIDs(3), newFG.WIDs(4)}))
                                If newFG.Mulls.Count = newFG.WIDs.Count - 1 Then
                                    fgNewCS1_2_2.Mulls.AddRange(New MullList(New Mull() {newFG.Mulls(2), newFG.Mulls(3)}))
                                End If
                                frameProdutFunctionCollection.Add(fgNewCS1_2_2)

                                Dim fgNewCS1_2_3 As New FrameGroup
                                fgNewCS1_2_3.GroupName = newFG.GroupName
                                fgNewCS1_2_3.WIDs.AddRange(New WindowList(New AWindow() {newFG.WIDs(5), newFG.WIDs(6)}))
                                If newFG.Mulls.Count = newFG.WIDs.Count - 1 Then
                                    fgNewCS1_2_3.Mulls.AddRange(New MullList(New Mull() {newFG.Mulls(5)}))
                                End If
                                frameProdutFunctionCollection.Add(fgNewCS1_2_3)

                            ElseIf intWIcount = 8 Then

                                Dim fgNewCS1_2_1 As New FrameGroup
                                fgNewCS1_2_1.GroupName = newFG.GroupName
                                fgNewCS1_2_1.WIDs.AddRange(New WindowList(New AWindow() {newFG.WIDs(0), newFG.WIDs(1), newFG.WIDs(2)}))
                                If newFG.Mulls.Count = newFG.WIDs.Count - 1 Then
                                    fgNewCS1_2_1.Mulls.AddRange(New MullList(New Mull() {newFG.Mulls(0), newFG.Mulls(1)}))
                                End If
                                frameProdutFunctionCollection.Add(fgNewCS1_2_1)

                                Dim fgNewCS1_2_2 As New FrameGroup
                                fgNewCS1_2_2.GroupName = newFG.GroupName
                                fgNewCS1_2_2.WIDs.AddRange(New WindowList(New AWindow() {newFG.WIDs(3), newFG.WIDs(4)}))
                                If newFG.Mulls.Count = newFG.WIDs.Count - 1 Then
                                    fgNewCS1_2_2.Mulls.AddRange(New MullList(New Mull() {newFG.Mulls(3)}))
                                End If
                                frameProdutFunctionCollection.Add(fgNewCS1_2_2)

                                Dim fgNewCS1_2_3 As New FrameGroup
                                fgNewCS1_2_3.GroupName = newFG.GroupName
                                fgNewCS1_2_3.WIDs.AddRange(New WindowList(New AWindow() {newFG.WIDs(5), newFG.WIDs(6), newFG.WIDs(7)}))
                                If newFG.Mulls.Count = newFG.WIDs.Count - 1 Then
                                    fgNewCS1_2_3.Mulls.AddRange(New MullList(New Mull() {newFG.Mulls(5), newFG.Mulls(6)}))
                                End If
                                frameProdutFunctionCollection.Add(fgNewCS1_2_3)

                            ElseIf intWIcount = 6 Or intWIcount = 9 Or intWIcount > 9 Then

                                ' For 6, 9 or more units, runs of three are taken from the
                                ' left, and the 1 or 2 left over form the last group. 10 gives
                                ' 3+3+3+1 and 11 gives 3+3+3+2.
                                Dim intGroupings As Integer = CInt(Floor(CDbl(newFG.WIDs.Count / 3.0)))
                                For intGroupCount As Integer = 0 To intGroupings - 1

                                    Dim fgNewCS1_2_1 As New FrameGroup
                                    fgNewCS1_2_1.GroupName = newFG.GroupName
                                    fgNewCS1_2_1.WIDs.AddRange(New WindowList(New AWindow() {newFG.WIDs(intGroupCount * 3), _
                                                                                            newFG.WIDs(intGroupCount * 3 + 1), _
                                                                                            newFG.WIDs(intGroupCount * 3 + 2)}))
                                    If newFG.Mulls.Count = newFG.WIDs.Count - 1 Then
                                        fgNewCS1_2_1.Mulls.AddRange(New MullList(New Mull() {newFG.Mulls(intGroupCount * 3), newFG.Mulls(intGroupCount * 3 + 1)}))
                                    End If
                                    frameProdutFunctionCollection.Add(fgNewCS1_2_1)

                                Next

                                ' The leftover is 0, 1 or 2. With 0, every unit is already in
                                ' a run of three.
                                Dim intLeftOverWIDnumber As Integer = newFG.WIDs.Count - (intGroupings * 3)
                                If intLeftOverWIDnumber = 1 Then
                                    Dim fgNewCS1_2_1 As New FrameGroup
                                    fgNewCS1_2_1.GroupName = newFG.GroupName
                                    fgNewCS1_2_1.WIDs.AddRange(New WindowList(New AWindow() {newFG.WIDs(newFG.WIDs.Count - 1)}))
                                    frameProdutFunctionCollection.Add(fgNewCS1_2_1)
                                ElseIf intLeftOverWIDnumber = 2 Then
                                    Dim fgNewCS1_2_1 As New FrameGroup
                                    fgNewCS1_2_1.GroupName = newFG.GroupName
                                    fgNewCS1_2_1.WIDs.AddRange(New WindowList(New AWindow() {newFG.WIDs(newFG.WIDs.Count - 2), newFG.WIDs(newFG.WIDs.Count - 1)}))
                                    If newFG.Mulls.Count = newFG.WIDs.Count - 1 Then
                                        fgNewCS1_2_1.Mulls.AddRange(New MullList(New Mull() {newFG.Mulls(newFG.Mulls.Count - 1)}))
                                    End If
                                    frameProdutFunctionCollection.Add(fgNewCS1_2_1)
                                End If

                            End If

                        ElseIf newFG.GroupName.ToString.StartsWith("CS2-") Then

                            ' CS2- series are split by combined Width instead of by count, at
                            ' most 144 per group.
                            Dim dMaxfGwd As Single = 144.0
                            Dim dCurrentfGwd As Single = 0.0
                            For Each w As AWindow In newFG.WIDs
                                dCurrentfGwd += w.Width
                            Next
                            ' A single unit wider than the maximum is still kept as one group.
                            If dCurrentfGwd <= dMaxfGwd Or newFG.WIDs.Count = 1 Then
                                'if the frame group of width is less than max width then no need to split
                                frameProdutFunctionCollection.Add(newFG)
                            Else

                                Dim bUseCS2WidestEquallySpacedCanopyAlg As Boolean = True
                                'this is to use the new frame group output algorithm for CS2 showing
                                Dim pFrameGroupList As New List(Of WindowList)
                                If bUseCS2WidestEquallySpacedCanopyAlg Then

                                    Dim pTempFrameGroupList As New List(Of WindowList)
                                    Dim pTempEndFrameGroupList As New List(Of WindowList)

                                    Dim pRemainingWindowGroup As New WindowList(newFG.WIDs)     'list of windows still to be assigned
                                    Dim TempWindowGroup As New WindowList                       'list at the start of windows
                                    Dim pEndTempWindowGroup As New WindowList                   'list at the end of windows

                                    ' Units are peeled one at a time from both ends into a
                                    ' start list and an end list, until the middle is closed
                                    ' as its own group, so the outer groups come out the same
                                    ' size. Five units of 40 (200 in total) give 40 | 120 |
                                    ' 40. Six units of 30 give 90 | 90.
                                    While pRemainingWindowGroup.Count <> 0

                                        'sum the width of windows that still need to be assigned 
                                        Dim dBayWindowWidth As Single = 0
                                        For Each pWin As AWindow In pRemainingWindowGroup
                                            dBayWindowWidth += pWin.Width
                                        Next

                                        ' An empty start list means either the first pass or
                                        ' that the previous round was closed.
                                        If TempWindowGroup.Count = 0 Then

                                            'check if the width of the last window that still needs to be assigned pluse the width of the current window is less than the max allowable window 
                                            If dBayWindowWidth <= dMaxfGwd Or pRemainingWindowGroup.Count = 1 Then
                                                'if it is less than then add that last winow to the new frame group
                                                'in this case, one frame group will have both windows on it because it is still less than the max. allowable frame group width
                                                TempWindowGroup.AddRange(pRemainingWindowGroup)
                                                pTempFrameGroupList.AddRange(TempWindowGroup)
                                                TempWindowGroup.Clear()
                                                pRemainingWindowGroup.Clear()
                                            Else
                                                'if adding the window of that last window exceeded the max. allowable width, then add it to the start and end of the list
                                                TempWindowGroup.Add(pRemainingWindowGroup(0))   'add the first window to the start of the list
                                                pRemainingWindowGroup.Remove(pRemainingWindowGroup(0))

                                                ' The end list is filled by inserting at the front,
                                                ' so it stays in left-to-right order.
                                                pEndTempWindowGroup.Insert(0, pRemainingWindowGroup(pRemainingWindowGroup.Count - 1))   'add the last window to the start of the list
                                                pRemainingWindowGroup.Remove(pRemainingWindowGroup(pRemainingWindowGroup.Count - 1))

                                                'if the remaining window list has no more windows left to process
                                                If pRemainingWindowGroup.Count = 0 Then
                                                    pTempFrameGroupList.Add(New WindowList(TempWindowGroup))                          'add the entire window list to the frame group list
                                                    TempWindowGroup.Clear()                                                 'clear the temp window list becaue it already been added
                                                    pTempEndFrameGroupList.Insert(0, New WindowList(pEndTempWindowGroup))    'add the end temp window list to the temp frame group list
                                                    pEndTempWindowGroup.Clear()                                             'clear the end temp window list because it already been added
                                                End If
                                            End If

                                        Else
                                            ' use the small list but find the lagest width of the two lists at the start and the end
                                            Dim dStartCutOffWidth As Single = 0
                                            For Each pWin As AWindow In TempWindowGroup
                                                dStartCutOffWidth += pWin.Width
                                            Next

                                            Dim dEndCutOffWidth As Single = 0
                                            For Each pWin As AWindow In pEndTempWindowGroup
                                                dEndCutOffWidth += pWin.Width
                                            Next

                                            ' The middle now fits in one group, so the only
                                            ' question left is whether to peel further or close.
                                            If dBayWindowWidth <= dMaxfGwd Then 'if the whole window group can fit on one frame group
                                                Dim dTempStartCutOffWidth As Single = dStartCutOffWidth
                                                Dim dTempEndCutOffWidth As Single = dEndCutOffWidth

                                                ' With an even count left, the code checks whether
                                                ' half the remaining units could go onto each side.
                                                ' If either side would then exceed the maximum, or
                                                ' the count is odd, the start, end and middle lists
                                                ' are closed as they stand.
                                                Dim bUseOneMoreWindowAtStart As Boolean = pRemainingWindowGroup.Count Mod 2 = 0 'if the total number of windows is even, then it is posible to add one more window

                                                If bUseOneMoreWindowAtStart Then 'if the total number of windows is even, then it is posible to add one more window

                                                    'add up the width of each window at the start ready to add another
                                                    For Index As Integer = 0 To CInt(pRemainingWindowGroup.Count / 2 - 1)
                                                        dTempStartCutOffWidth += pRemainingWindowGroup(Index).Width
                                                    Next
                                                    'add up the width of each window at the end ready to add another
                                                    For Index As Integer = 0 To CInt(pRemainingWindowGroup.Count / 2 - 1)
                                                        dTempEndCutOffWidth += pRemainingWindowGroup(pRemainingWindowGroup.Count - 1 - Index).Width
                                                    Next
                                                End If

                                                'if the number of windows even and the total is of the two lists exceeded the max. allowable widht or if the last window is still under the max. allowable width
                                                If bUseOneMoreWindowAtStart = False OrElse dTempStartCutOffWidth > dMaxfGwd Or dTempEndCutOffWidth > dMaxfGwd Then
                                                    'then add the lists acurately.

                                                    pTempFrameGroupList.Add(New WindowList(TempWindowGroup))                          'add the entire window list to the frame group list
                                                    TempWindowGroup.Clear()                                                 'clear the temp window list becaue it already been added
                                                    pTempEndFrameGroupList.Insert(0, New WindowList(pEndTempWindowGroup))    'add the end temp window list to the temp frame group list
                                                    pEndTempWindowGroup.Clear()                                             'clear the end temp window list because it already been added

                                                    pTempFrameGroupList.Add(New WindowList(pRemainingWindowGroup))            'add the entire window list to the frame group list
                                                    TempWindowGroup.Clear()                                                 'clear the temp window list becaue it already been added
                                                    pRemainingWindowGroup.Clear()

                                                Else
                                                    'add one window to the temp frame group list
                                                    TempWindowGroup.Add(pRemainingWindowGroup(0))
                                                    pRemainingWindowGroup.Remove(pRemainingWindowGroup(0))

                                                    'add one window to the end temp frame group list
                                                    pEndTempWindowGroup.Insert(0, pRemainingWindowGroup(pRemainingWindowGroup.Count - 1))
                                                    pRemainingWindowGroup.Remove(pRemainingWindowGroup(pRemainingWindowGroup.Count - 1))


                                                    'if the remaining window list has no more windows left to process
                                                    If pRemainingWindowGroup.Count = 0 Then
                                                        pTempFrameGroupList.Add(New WindowList(TempWindowGroup))                          'add the entire window list to the frame group list
                                                        TempWindowGroup.Clear()                                                 'clear the temp window list becaue it already been added
                                                        pTempEndFrameGroupList.Insert(0, New WindowList(pEndTempWindowGroup))    'add the end temp window list to the temp frame group list
                                                        pEndTempWindowGroup.Clear()                                             'clear the end temp window list because it already been added
                                                    End If

                                                End If

                                            Else

                                                'add one window to the temp frame group list
                                                TempWindowGroup.Add(pRemainingWindowGroup(0))
                                                pRemainingWindowGroup.Remove(pRemainingWindowGroup(0))

                                                'add one window to the end temp frame group list
                                                pEndTempWindowGroup.Add(pRemainingWindowGroup(pRemainingWindowGroup.Count - 1))
                                                pRemainingWindowGroup.Remove(pRemainingWindowGroup(pRemainingWindowGroup.Count - 1))

                                            End If

                                        End If

                                    End While

                                    pFrameGroupList.AddRange(pTempFrameGroupList)
                                    ' End groups follow the start groups. Because they were
                                    ' inserted at the front, the whole list reads left to
                                    ' right.
                                    pFrameGroupList.AddRange(pTempEndFrameGroupList)
                                End If

                                ' The unit lists only decide membership. The groups are
                                ' rebuilt by walking newFG.WIDs in order, so each output group
                                ' is a consecutive run.
                                For I As Integer = 0 To newFG.WIDs.Count - 1

                                    If frameProdutFunctionCollection.Count = 0 Then
                                        Dim fNew As New FrameGroup
                                        fNew.GroupName = newFG.GroupName
                                        fNew.WIDs.Add(newFG.WIDs.Item(I))
                                        frameProdutFunctionCollection.Add(fNew)
                                    Else
                                        Dim bAddWIDToFG As Boolean = False

                                        If bUseCS2WidestEquallySpacedCanopyAlg Then
                                            If frameProdutFunctionCollection.Count > 0 Then
                                                For Each pList As WindowList In pFrameGroupList
                                                    ' A unit stays in the current group only if one list
                                                    ' holds both it and the first unit of that group;
                                                    ' otherwise it opens a new group.
                                                    If pList.Contains(frameProdutFunctionCollection(frameProdutFunctionCollection.Count - 1).WIDs(0)) And pList.Contains(newFG.WIDs(I)) Then
                                                        bAddWIDToFG = True
                                                        Exit For
                                                    End If
                                                Next
                                            End If

                                        Else

                                            'the total width of the frame group must less than equal max frame group width
                                            If frameProdutFunctionCollection.Count > 0 Then
                                                Dim dTempWdTracker As Single = 0
                                                For Each w As AWindow In frameProdutFunctionCollection(frameProdutFunctionCollection.Count - 1).WIDs
                                                    dTempWdTracker += w.Width
                                                Next
                                                If dTempWdTracker + newFG.WIDs.Item(I).Width <= dMaxfGwd Then
                                                    bAddWIDToFG = True
                                                End If
                                            End If

                                        End If
                                        'if all the criteria is met
                                        If bAddWIDToFG Then
                                            frameProdutFunctionCollection(frameProdutFunctionCollection.Count - 1).WIDs.Add(newFG.WIDs.Item(I))

                                            If newFG.Mulls.Count = newFG.WIDs.Count - 1 Then
                                                frameProdutFunctionCollection(frameProdutFunctionCollection.Count - 1).Mulls.Add(newFG.Mulls.Item(I - 1))
                                            End If
                                        Else
                                            'the total width will exceed max frame group width so create a new one
                                            Dim fNew As New FrameGroup
                                            fNew.GroupName = newFG.GroupName
                                            fNew.WIDs.Add(newFG.WIDs.Item(I))
                                            frameProdutFunctionCollection.Add(fNew)
                                        End If
                                    End If
                                Next
                            End If
                        Else
                            frameProdutFunctionCollection.Add(newFG)
                        End If
                    End If

                    ' Added after splitting, so later seeds see every split piece in the
                    ' duplicate check above.
                    For Each item As FrameGroup In frameProdutFunctionCollection
                        framegroups.Add(item)
                    Next
                End If
            Next

            ' Without it, Nothing is returned even though framegroups was filled.
            If bDoorTransomExists Then
                If bGenerateOuterSegments Then
                    For Each fg As FrameGroup In framegroups
                        ' Outer segments are computed only after all grouping and splitting,
                        ' once per final group.
                        fg.OuterSegments = SharedLibrary.CalcComLengthHelpers.GetOuterSegments(fg.WIDs)
                    Next
                End If

                Return framegroups
            End If
        End If

        ' Nothing is returned when the list is empty or no seed entered the joining branch;
        ' callers must handle it.
        Return Nothing
    End Function

#End Region

#End Region

#End Region

End Class
