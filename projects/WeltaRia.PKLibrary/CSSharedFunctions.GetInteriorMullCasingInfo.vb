' Decides, for every mull of one sub-mull group, which interior casing or jamb treatment it gets,
' and returns that choice as a dictionary keyed by mull. GetInteriorMullCasingInfo first seeds
' each mull with NotApplicable. It then takes one of two rule paths, chosen by the series makeup
' of the group's windows, and reads unit and wrapping answers through
' GetQuestionCurrentBackEndValue and product tests such as CC_IsExteriorDoor. Each path sorts
' windows into lists, counts list members on both sides of every true mull to pick a base value,
' and then runs repeat-until-stable passes that spread a value to NoCasing mulls lining up with
' mulls that already hold it. Later steps only rewrite mulls still at NoCasing, so step order sets
' precedence, and a last pass renames leftover placeholder values.
Imports System.Data.SqlClient
Imports WeltaRia.PKLibrary.CommonConstants
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns one entry per mull of oSMG. A mull keeps NotApplicable when the group has no
    ''' windows, when the windows fit neither rule path, when its type is NotAMull, or when no
    ''' counted window and no forcing option applies to it. bCheckJambIndividuallyQA is read only on
    ''' the complementary path, where, together with a 'Yes (Optional)' answer, it forces every true
    ''' mull to FullJambToFullDepth.
    ''' </summary>
    Public Shared Function GetInteriorMullCasingInfo(ByVal oSMG As MullHelpers.SubMullGroup, ByVal bCheckJambIndividuallyQA As Boolean) As Dictionary(Of Mull, MilenixInteriorMullCasingInfo)
        ' Built fresh on every call. The early returns hand back this empty dictionary, so a
        ' missing group or a group with no mulls gives an empty result rather than Nothing.
        Dim dicInteriorMullCasingInfo As New Dictionary(Of Mull, MilenixInteriorMullCasingInfo)
        If oSMG Is Nothing Then
            Return dicInteriorMullCasingInfo
        End If
        If oSMG.Mulls.Count <= 0 Then
            Return dicInteriorMullCasingInfo
        End If

        'Go through each mull in the List and add an entry in the dictionary with the default
        For intMullCount As Integer = 0 To oSMG.Mulls.Count - 1
            ' Dictionary.Add throws if the same mull key appears twice in oSMG.Mulls. Seeding
            ' every mull here lets the later passes index dicInteriorMullCasingInfo(oMull) without
            ' a ContainsKey check. Only mulls reached through a window's side-mull lists may be
            ' absent, and those lookups are guarded.
            dicInteriorMullCasingInfo.Add(oSMG.Mulls(intMullCount), MilenixInteriorMullCasingInfo.NotApplicable)
        Next intMullCount

        'Count the marvel/ultra windows and the complementary windows in this submullgroup
        Dim intMarvelOrUltraWindowCount As Integer = 0
        ' The two counts never overlap. A window of the collection tested below lands in the first
        ' count only when it is not a complementary product, and in the second only when it is;
        ' the three other series named in the second test always count as complementary. A window
        ' of any other series counts in neither, so a group made only of such windows takes
        ' neither branch and every mull stays NotApplicable.
        Dim intComplementaryWindowCount As Integer = 0
        For Each oWin As AWindow In oSMG.WIDs
            If (oWin.SeriesName = "VistaLuxe Collection") AndAlso (Not CC_IsComplementaryProducts(oWin)) Then
                intMarvelOrUltraWindowCount += 1
            End If
            If oWin.SeriesName = "Heritage Series" Or oWin.SeriesName = "Ultra Series" Or oWin.SeriesName = "Classic Series" Or (oWin.SeriesName = "VistaLuxe Collection" AndAlso CC_IsComplementaryProducts(oWin)) Then
                intComplementaryWindowCount += 1
            End If
        Next oWin
        ' This check must stay before the branch test. With no windows both counts are zero, so
        ' intMarvelOrUltraWindowCount = oSMG.WIDs.Count would be true and the first path would
        ' index oSMG.WIDs(0) on an empty list.
        If oSMG.WIDs.Count <= 0 Then
            'Only continue if there is one or more windows in this submullgroup
            Return dicInteriorMullCasingInfo
        End If

        ' Only the keys of this dictionary are used, by step 7, to find steel stiffener mulls that
        ' sit on a steel knee wall.
        Dim oSteelKneeWallMullDictionary As Dictionary(Of Mull, MilenixSteelKneeWallMullInfo) = GetSteelKneeWallMullInfo(oSMG)

        ' This path runs only when every window of the group was counted in
        ' intMarvelOrUltraWindowCount. Example: with four windows of which three were counted, 3
        ' <> 4, so if the fourth is complementary the group goes to the ElseIf path instead.
        If intMarvelOrUltraWindowCount = oSMG.WIDs.Count Then
            'Get the answers to the questions 'Flush Interior Look', 'Floor Sill on Bottommost Window(s)' and 'Modify Interior Mull Casing'
            Dim strFlushInteriorLook As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(0).ParentWrapping, "Casing-Jambs-Trim", "Flush Interior Look", True, "")
            ' These group answers are read once from the first window's ParentWrapping and applied
            ' to every mull. strFloorSillOnBottommostWindows is later matched by substring, not
            ' equality.
            Dim strFloorSillOnBottommostWindows As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(0).ParentWrapping, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True, "")
            Dim strModifyInteriorMullCasingAnswer As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(0).ParentWrapping, "Casing-Jambs-Trim", "Modify Interior Mull Casing", True, "")
            ' Each unit is classified once, here, so the mull passes below can test membership
            ' with Contains instead of re-reading questions for every mull. A window may sit in
            ' several lists at once.
            Dim oWinDirectSetT200List As New WindowList 'Contains Unit Inswing Windows
            Dim oAllWinBottomT200List As New WindowList 'Contains units with a floor sill (Inswing)
            Dim oAllWinBottomT100List As New WindowList 'Contains units with a floor sill (Outswing)
            Dim oMarvelOrUltraBottomTravelPhantomList As New WindowList 'Contains casements/awnings with an electronic operator or a matching stop profile
            Dim oSlimLineCasingList As New WindowList 'Contains casements hinged left/right and awnings hinged V
            For Each oWin As AWindow In oSMG.WIDs
                ' Every question answer is fetched for every window before any test, so each
                ' window costs the same number of lookups whichever lists it joins.
                Dim bIsReg As Boolean = CC_IsExteriorDoor(oWin)
                Dim bIsDoorTransom As Boolean = CC_IsSwingingDoorTransom(oWin)
                Dim strFrameType As String = GetQuestionCurrentBackEndValue(oWin, "Unit", "Frame Type", True, "")
                Dim strUnitOperation As String = GetQuestionCurrentBackEndValue(oWin, "Unit", "Operation", True, "")
                Dim strUnitSidelite As String = GetQuestionCurrentBackEndValue(oWin, "Unit", "Sidelite Operation", True, "")
                Dim bIsCasement As Boolean = CC_IsCasement(oWin)
                Dim bIsAwning As Boolean = CC_IsAwning(oWin)
                Dim strHinging As String = GetQuestionCurrentBackEndValue(oWin, "Unit", "Hinging", True, "")
                Dim strStopProfile As String = GetQuestionCurrentBackEndValue(oWin, "Unit", "Stop Profile", True, "")
                Dim strHardware As String = GetQuestionCurrentBackEndValue(oWin, "Hardware-Accessories", "Window Hardware", True, "")
                Dim bIsWinWithFloorSill As Boolean = CC_IsWindowWithFloorSill(oWin)
                ' A window joins the direct-set list only when it is an inswing unit and is either
                ' an exterior door whose sidelite operation is not 'Fixed - Direct Set' or a
                ' swinging-door transom whose frame type is not 'Direct Set'. Every other window,
                ' whether outswing or not, later counts toward the T100 totals in step 1.
                If strUnitOperation = "Inswing" And ((bIsReg And strUnitSidelite <> "Fixed - Direct Set") Or (bIsDoorTransom And strFrameType <> "Direct Set")) Then
                    oWinDirectSetT200List.Add(oWin)
                End If
                ' A floor-sill window goes into the inswing list, the outswing list, or both,
                ' depending on which words the group answer contains. With an answer naming
                ' neither word it joins no bottom list.
                If bIsWinWithFloorSill And strFloorSillOnBottommostWindows.Contains("Inswing") Then
                    oAllWinBottomT200List.Add(oWin)
                End If
                If bIsWinWithFloorSill And strFloorSillOnBottommostWindows.Contains("Outswing") Then
                    oAllWinBottomT100List.Add(oWin)
                End If
                ' Casements and awnings qualify through either the operator hardware answer or the
                ' matching square stop profile. Steps 5 and 6 read this list.
                If (bIsCasement Or bIsAwning) And (strHardware = "Marvel Electronic Operator" Or strStopProfile = "Square (Match Marvel Operator)") Then
                    oMarvelOrUltraBottomTravelPhantomList.Add(oWin)
                End If
                ' Only casements hinged L or R and awnings hinged V qualify. This list feeds step
                ' 8 alone.
                If ((bIsCasement And (strHinging = "L" Or strHinging = "R")) Or (bIsAwning And strHinging = "V")) Then
                    oSlimLineCasingList.Add(oWin)
                End If
            Next oWin

            '1) Count the inswing and other units on both sides of each true mull
            For Each oMull As Mull In oSMG.Mulls
                ' NotAMull entries are skipped in step 1 and keep NotApplicable. Every later step
                ' touches only NoCasing mulls, so they keep NotApplicable to the end.
                If Not (oMull.MullType = MullTypes.NotAMull) Then
                    'Only excute the following if the mull is a true mull
                    Dim intNumofT200LeftTopWins As Integer = 0
                    Dim intNumofT200LeftBottomWins As Integer = 0
                    Dim intNumofT100LeftTopWins As Integer = 0
                    Dim intNumofT100LeftBottomWins As Integer = 0
                    ' Both orientations fill the same four counters, so only the T200 and T100
                    ' totals matter below. A vertical mull counts its top and bottom windows, and
                    ' a horizontal mull counts its left and right windows. Example: a vertical
                    ' mull with one direct-set door on top and two windows below gives a T200
                    ' total of 1 and a T100 total of 2.
                    Select Case oMull.MullOrientation
                        Case MullOrientations.Vertical
                            'Check if it has top windows
                            If oMull.TopWindows.Count > 0 Then
                                For Each oWin As AWindow In oMull.TopWindows
                                    If oWinDirectSetT200List.Contains(oWin) Then
                                        intNumofT200LeftTopWins += 1
                                    Else
                                        intNumofT100LeftTopWins += 1
                                    End If
                                Next oWin
                            End If
                            'Check if it has bottom windows
                            If oMull.BottomWindows.Count > 0 Then
                                For Each oWin As AWindow In oMull.BottomWindows
                                    If oWinDirectSetT200List.Contains(oWin) Then
                                        intNumofT200LeftBottomWins += 1
                                    Else
                                        intNumofT100LeftBottomWins += 1
                                    End If
                                Next oWin
                            End If

                        Case MullOrientations.Horizontal
                            'Check if it has left windows
                            If oMull.LeftWindows.Count > 0 Then
                                For Each oWin As AWindow In oMull.LeftWindows
                                    If oWinDirectSetT200List.Contains(oWin) Then
                                        intNumofT200LeftTopWins += 1
                                    Else
                                        intNumofT100LeftTopWins += 1
                                    End If
                                Next oWin
                            End If
                            'Check if it has right windows
                            If oMull.RightWindows.Count > 0 Then
                                For Each oWin As AWindow In oMull.RightWindows
                                    If oWinDirectSetT200List.Contains(oWin) Then
                                        intNumofT200LeftBottomWins += 1
                                    Else
                                        intNumofT100LeftBottomWins += 1
                                    End If
                                Next oWin
                            End If
                    End Select
                    Dim bContainsSteelStiffenerWithSpecificDoorPanelDepth As Boolean = False
                    ' AndAlso short-circuits, so SelectedMullOptionBackendName is read only after
                    ' SelectedMullOption is known to be non-null, and the depth test runs only
                    ' when CurrentAnswer exists.
                    If Not (oMull.SelectedMullOption Is Nothing) AndAlso oMull.SelectedMullOptionBackendName = "Steel Stiffener" AndAlso Not (oMull.CurrentAnswer Is Nothing) Then
                        'Determine if the mull has steel stiffener with door panel depth of 5-1/2" or 6-1/2". In this case, the interior mull should always be full jamb
                        If oMull.CurrentAnswer.BackendName.Contains("5-1/2"" Depth") Or oMull.CurrentAnswer.BackendName.Contains("6-1/2"" Depth") Then
                            bContainsSteelStiffenerWithSpecificDoorPanelDepth = True
                        End If
                    End If
                    ' The branches are tried in order, so the flush-look answer matters only when
                    ' direct-set windows exist. Example with flush 'Yes': T200 1 and T100 2 gives
                    ' FullJambFlush, while T200 2 and T100 0 gives FullJambUpperHorizOnly. With
                    ' any other answer, any T200 window gives FullJamb. A 5-1/2 or 6-1/2 depth
                    ' stiffener with no T200 window reaches only the third branch, so it gets
                    ' FullJamb even under flush 'Yes'. A mull with no windows and no such
                    ' stiffener matches nothing and stays NotApplicable.
                    If strFlushInteriorLook = "Yes" AndAlso (intNumofT200LeftTopWins + intNumofT200LeftBottomWins > 0 And intNumofT100LeftTopWins + intNumofT100LeftBottomWins > 0) Then
                        'Full Jamb (Flush Interior Look)
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.FullJambFlush
                    ElseIf strFlushInteriorLook = "Yes" AndAlso intNumofT200LeftTopWins + intNumofT200LeftBottomWins > 0 Then
                        'Upper Jambs Only
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.FullJambUpperHorizOnly
                    ElseIf (intNumofT200LeftTopWins + intNumofT200LeftBottomWins > 0) Or bContainsSteelStiffenerWithSpecificDoorPanelDepth Then
                        'Full Jamb
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.FullJamb
                    ElseIf intNumofT100LeftTopWins + intNumofT100LeftBottomWins > 0 Then
                        'No Casing
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasing
                    End If
                End If
            Next oMull

            '2) Check the mulls that have units with an inswing floor sill
            For Each oMull As Mull In oSMG.Mulls
                ' Step 2 revisits only horizontal mulls that step 1 left at NoCasing. A mull
                ' already given a full jamb, or left NotApplicable, is not reconsidered here.
                If dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasing AndAlso oMull.MullOrientation = MullOrientations.Horizontal Then
                    'Check if there is a unit with a floor sill on both sides of the mull
                    Dim bFloorSillOnBothSides As Boolean = False
                    ' The nested loops stop at the first left/right pair of inswing floor-sill
                    ' windows. The outer Exit For is needed because the inner one leaves only the
                    ' right-side loop.
                    For Each oLWin As AWindow In oMull.LeftWindows
                        If oAllWinBottomT200List.Contains(oLWin) Then
                            For Each oRWin As AWindow In oMull.RightWindows
                                If oAllWinBottomT200List.Contains(oRWin) Then
                                    bFloorSillOnBothSides = True
                                    Exit For
                                End If
                            Next oRWin
                        End If
                        If bFloorSillOnBothSides Then
                            Exit For
                        End If
                    Next oLWin
                    ' With floor sills on both sides, the upgrade depends on the mull itself: only
                    ' a Port, or a Mull whose option is the steel stiffener, changes. Any other
                    ' type stays NoCasing, and the top-alignment test in the Else branch is never
                    ' tried for it.
                    If bFloorSillOnBothSides Then
                        If oMull.MullType = MullTypes.Port OrElse (oMull.MullType = MullTypes.Mull AndAlso Not (oMull.SelectedMullOption Is Nothing) AndAlso oMull.SelectedMullOptionBackendName = "Steel Stiffener") Then
                            If strFlushInteriorLook = "Yes" Then
                                dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.FullJambFlush
                            Else
                                dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.FullJamb
                            End If
                        End If
                    Else
                        'Find the top of the units on each side of the mull
                        Dim dblMullBottomEndYPosition As Single = oMull.EndY
                        ' The value taken is the smallest StartY among the left windows, starting
                        ' from the mull's EndY, so it stays at EndY when the side has no windows.
                        ' The right side gets its own value, and each side's windows are compared
                        ' against the opposite side's value.
                        For Each oWin As AWindow In oMull.LeftWindows
                            If oWin.StartY < dblMullBottomEndYPosition Then
                                dblMullBottomEndYPosition = oWin.StartY
                            End If
                        Next oWin
                        Dim dblMullRightBottomEndYPosition As Single = oMull.EndY
                        For Each oWin As AWindow In oMull.RightWindows
                            If oWin.StartY < dblMullRightBottomEndYPosition Then
                                dblMullRightBottomEndYPosition = oWin.StartY
                            End If
                        Next oWin
                        'Check the left windows with a floor sill against the right side
                        For Each oLWin As AWindow In oMull.LeftWindows
                            If oAllWinBottomT200List.Contains(oLWin) Then
                                ' A left inswing floor-sill window upgrades the mull when its
                                ' StartY is at least the right side's smallest StartY minus 7/8
                                ' plus that window's ReturnFloorSillOffset custom value. Example:
                                ' with offset 0 and right-side value 40, a window at StartY 39.5
                                ' passes because 40 - 0.875 = 39.125 <= 39.5. A window at StartY
                                ' 39 fails.
                                Dim dblMostTopLeftWinFrameFloorSillLength As Single = 7 / 8.0 + CustomValue("ReturnFloorSillOffset", oLWin.ParentCommon, oLWin)
                                If dblMullRightBottomEndYPosition - dblMostTopLeftWinFrameFloorSillLength <= oLWin.StartY Then
                                    If strFlushInteriorLook = "Yes" Then
                                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.FullJambFlush
                                    Else
                                        'Full Jamb
                                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.FullJamb
                                    End If
                                    ' The first qualifying window settles the left side. The
                                    ' right-side loop still runs and may assign the same value
                                    ' again.
                                    Exit For
                                End If
                            End If
                        Next oLWin
                        'Check the right windows with a floor sill against the left side
                        For Each oRWin As AWindow In oMull.RightWindows
                            If oAllWinBottomT200List.Contains(oRWin) Then
                                ' Mirror of the left-side test, measured against the left side's
                                ' smallest StartY. Either side alone is enough to upgrade the
                                ' mull.
                                Dim dblMostTopRightWinFrameFloorSillLength As Single = 7 / 8.0 + CustomValue("ReturnFloorSillOffset", oRWin.ParentCommon, oRWin)
                                If dblMullBottomEndYPosition - dblMostTopRightWinFrameFloorSillLength <= oRWin.StartY Then
                                    If strFlushInteriorLook = "Yes" Then
                                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.FullJambFlush
                                    Else
                                        'Full Jamb
                                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.FullJamb
                                    End If
                                    Exit For
                                End If
                            End If
                        Next oRWin
                    End If
                End If
            Next oMull

            '3) Loop until no changes has been made to the mulls that line up with a full jamb mull
            Dim bAnyChangeInMullHasBeenMade As Boolean = True
            ' Step 3 repeats whole passes until one makes no change, so a full jamb can spread
            ' along a chain of aligned mulls in any list order. The loop always ends: only
            ' NoCasing mulls are tested, and each change moves one to a Full value it never
            ' leaves, so there are at most Mulls.Count changing passes plus one final pass.
            Do While bAnyChangeInMullHasBeenMade
                bAnyChangeInMullHasBeenMade = False
                For Each oMull As Mull In oSMG.Mulls
                    Dim bMatchesFullJamb As Boolean = False
                    ' Only NoCasing mulls are tested, so NotApplicable mulls and mulls that
                    ' already carry a value never change in this loop.
                    If dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasing Then
                        Select Case oMull.MullOrientation
                            Case MullOrientations.Vertical
                                ' A vertical mull matches when, among two or more windows on its
                                ' top side, a full mull appears in one window's LeftMulls and also
                                ' in another window's RightMulls, so that mull sits between two
                                ' windows on the same side of this one. The bottom side gets the
                                ' same test. A side with one window cannot match.
                                If oMull.TopWindows.Count > 1 Then
                                    For Each oWin As AWindow In oMull.TopWindows
                                        If oWin.LeftMulls.Count > 0 Then
                                            For Each oSideMull As Mull In oWin.LeftMulls
                                                ' ContainsKey is needed because a window's side
                                                ' mulls can include mulls outside oSMG.Mulls, which
                                                ' were never seeded. The test reads the enum
                                                ' member's name, so every value whose name begins
                                                ' with 'Full' counts as a source, and renaming an
                                                ' enum member changes which mulls spread.
                                                If dicInteriorMullCasingInfo.ContainsKey(oSideMull) AndAlso dicInteriorMullCasingInfo(oSideMull).ToString().StartsWith("Full") Then
                                                    For Each oOtherWin As AWindow In oMull.TopWindows
                                                        If oWin IsNot oOtherWin AndAlso oOtherWin.RightMulls.Count > 0 Then
                                                            For Each oOtherSideMull As Mull In oOtherWin.RightMulls
                                                                ' The scan does not stop at a match. Setting the
                                                                ' flag again has no further effect.
                                                                If oOtherSideMull Is oSideMull Then
                                                                    bMatchesFullJamb = True
                                                                End If
                                                            Next oOtherSideMull
                                                        End If
                                                    Next oOtherWin
                                                End If
                                            Next oSideMull
                                        End If
                                    Next oWin
                                End If
                                If oMull.BottomWindows.Count > 1 Then
                                    For Each oWin As AWindow In oMull.BottomWindows
                                        If oWin.LeftMulls.Count > 0 Then
                                            For Each oSideMull As Mull In oWin.LeftMulls
                                                If dicInteriorMullCasingInfo.ContainsKey(oSideMull) AndAlso dicInteriorMullCasingInfo(oSideMull).ToString().StartsWith("Full") Then
                                                    For Each oOtherWin As AWindow In oMull.BottomWindows
                                                        If oWin IsNot oOtherWin AndAlso oOtherWin.RightMulls.Count > 0 Then
                                                            For Each oOtherSideMull As Mull In oOtherWin.RightMulls
                                                                If oOtherSideMull Is oSideMull Then
                                                                    bMatchesFullJamb = True
                                                                End If
                                                            Next oOtherSideMull
                                                        End If
                                                    Next oOtherWin
                                                End If
                                            Next oSideMull
                                        End If
                                    Next oWin
                                End If
                            ' Horizontal mulls use the same pairing on their left and right
                            ' windows, looking for the full mull in one window's TopMulls and in
                            ' another window's BottomMulls.
                            Case MullOrientations.Horizontal
                                If oMull.LeftWindows.Count > 1 Then
                                    For Each oWin As AWindow In oMull.LeftWindows
                                        If oWin.TopMulls.Count > 0 Then
                                            For Each oSideMull As Mull In oWin.TopMulls
                                                If dicInteriorMullCasingInfo.ContainsKey(oSideMull) AndAlso dicInteriorMullCasingInfo(oSideMull).ToString().StartsWith("Full") Then
                                                    For Each oOtherWin As AWindow In oMull.LeftWindows
                                                        If oWin IsNot oOtherWin AndAlso oOtherWin.BottomMulls.Count > 0 Then
                                                            For Each oOtherSideMull As Mull In oOtherWin.BottomMulls
                                                                If oOtherSideMull Is oSideMull Then
                                                                    bMatchesFullJamb = True
                                                                End If
                                                            Next oOtherSideMull
                                                        End If
                                                    Next oOtherWin
                                                End If
                                            Next oSideMull
                                        End If
                                    Next oWin
                                End If
                                If oMull.RightWindows.Count > 1 Then
                                    For Each oWin As AWindow In oMull.RightWindows
                                        If oWin.TopMulls.Count > 0 Then
                                            For Each oSideMull As Mull In oWin.TopMulls
                                                If dicInteriorMullCasingInfo.ContainsKey(oSideMull) AndAlso dicInteriorMullCasingInfo(oSideMull).ToString().StartsWith("Full") Then
                                                    For Each oOtherWin As AWindow In oMull.RightWindows
                                                        If oWin IsNot oOtherWin AndAlso oOtherWin.BottomMulls.Count > 0 Then
                                                            For Each oOtherSideMull As Mull In oOtherWin.BottomMulls
                                                                If oOtherSideMull Is oSideMull Then
                                                                    bMatchesFullJamb = True
                                                                End If
                                                            Next oOtherSideMull
                                                        End If
                                                    Next oOtherWin
                                                End If
                                            Next oSideMull
                                        End If
                                    Next oWin
                                End If
                        End Select
                    End If
                    ' The new value follows the group flush-look answer. Setting the change flag
                    ' forces another pass, so mulls aligned with this one are checked again.
                    If bMatchesFullJamb Then
                        If strFlushInteriorLook = "Yes" Then
                            dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.FullJambFlush
                        Else
                            dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.FullJamb
                        End If
                        bAnyChangeInMullHasBeenMade = True
                    End If
                Next oMull
            Loop

            '4) Steel Stiffener with 4-1/2" depth pan
            For Each oMull As Mull In oSMG.Mulls
                ' Step 4 runs after all full-jamb spreading. A 4-1/2 depth steel stiffener mull
                ' that already gained a full jamb keeps it, and only one still at NoCasing becomes
                ' MullSpecialtyExteriorResponsibility.
                If dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasing AndAlso Not (oMull.SelectedMullOption Is Nothing) AndAlso oMull.SelectedMullOption.BackendName = "Steel Stiffener" AndAlso Not (oMull.CurrentAnswer Is Nothing) AndAlso oMull.CurrentAnswer.BackendName.Contains("4-1/2"" Depth") Then
                    dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.MullSpecialtyExteriorResponsibility
                End If
            Next oMull

            '5) Vertical mulls with an electronic operator unit on top
            For Each oMull As Mull In oSMG.Mulls
                ' Any single top window in the bottom-travel list is enough. Bottom windows are
                ' not examined for vertical mulls.
                If dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasing AndAlso oMull.MullOrientation = MullOrientations.Vertical Then
                    For Each oWin As AWindow In oMull.TopWindows
                        If oMarvelOrUltraBottomTravelPhantomList.Contains(oWin) Then
                            dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.MullSpecialtyExteriorResponsibility
                            Exit For
                        End If
                    Next oWin
                End If
            Next oMull

            '6) Horizontal mulls with an electronic operator unit at the top of either side
            For Each oMull As Mull In oSMG.Mulls
                If dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasing AndAlso oMull.MullOrientation = MullOrientations.Horizontal Then
                    ' This step uses the same top-finding as step 2, but the allowance is 2.9375
                    ' plus the ReturnFloorSillOffset custom value, and the window must be in the
                    ' bottom-travel list. Example: with offset 0 and right-side value 40, a left
                    ' window at StartY 37.5 passes because 40 - 2.9375 = 37.0625 <= 37.5. A window
                    ' at 37 fails.
                    Dim dblMullBottomEndYPosition As Single = oMull.EndY
                    For Each oWin As AWindow In oMull.LeftWindows
                        If oWin.StartY < dblMullBottomEndYPosition Then
                            dblMullBottomEndYPosition = oWin.StartY
                        End If
                    Next oWin
                    Dim dblMullRightBottomEndYPosition As Single = oMull.EndY
                    For Each oWin As AWindow In oMull.RightWindows
                        If oWin.StartY < dblMullRightBottomEndYPosition Then
                            dblMullRightBottomEndYPosition = oWin.StartY
                        End If
                    Next oWin
                    For Each oLWin As AWindow In oMull.LeftWindows
                        If oMarvelOrUltraBottomTravelPhantomList.Contains(oLWin) Then
                            Dim dblLeftWinOffset As Single = 2.9375 + CustomValue("ReturnFloorSillOffset", oLWin.ParentCommon, oLWin)
                            If dblMullRightBottomEndYPosition - dblLeftWinOffset <= oLWin.StartY Then
                                dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.MullSpecialtyExteriorResponsibility
                                Exit For
                            End If
                        End If
                    Next oLWin
                    For Each oRWin As AWindow In oMull.RightWindows
                        If oMarvelOrUltraBottomTravelPhantomList.Contains(oRWin) Then
                            Dim dblRightWinOffset As Single = 2.9375 + CustomValue("ReturnFloorSillOffset", oRWin.ParentCommon, oRWin)
                            If dblMullBottomEndYPosition - dblRightWinOffset <= oRWin.StartY Then
                                dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.MullSpecialtyExteriorResponsibility
                                Exit For
                            End If
                        End If
                    Next oRWin
                End If
            Next oMull

            'Loop until no changes has been made to the mulls that has the same interior mull casing
            bAnyChangeInMullHasBeenMade = True
            ' Spreads MullSpecialtyExteriorResponsibility to NoCasing mulls for which
            ' GetInteriorMullCasingInfo_FoundMatchingAdjacent reports a match, repeating passes
            ' until none changes. Because this runs before step 7, a mull given the specialty
            ' value here is no longer NoCasing when the knee-wall rule runs.
            Do While bAnyChangeInMullHasBeenMade
                bAnyChangeInMullHasBeenMade = False
                For Each oMull As Mull In oSMG.Mulls
                    If dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasing AndAlso GetInteriorMullCasingInfo_FoundMatchingAdjacent(oMull, dicInteriorMullCasingInfo, MilenixInteriorMullCasingInfo.MullSpecialtyExteriorResponsibility) Then
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.MullSpecialtyExteriorResponsibility
                        bAnyChangeInMullHasBeenMade = True
                    End If
                Next oMull
            Loop

            '7) Steel Stiffener with 3-1/2" depth pan on a steel knee wall
            For Each oMull As Mull In oSMG.Mulls
                ' Step 7 needs three things: a NoCasing mull, a steel stiffener whose answer
                ' contains the 3-1/2 depth text, and a key in the knee-wall dictionary built
                ' before the branch. A 3-1/2 depth stiffener that is not on a knee wall stays
                ' NoCasing here and can still become MullJamb in step 10 if no step in between
                ' changes it.
                If (dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasing) AndAlso (Not oMull.SelectedMullOption Is Nothing AndAlso oMull.SelectedMullOption.BackendName = "Steel Stiffener" AndAlso Not oMull.CurrentAnswer Is Nothing AndAlso oMull.CurrentAnswer.BackendName.Contains("3-1/2"" Depth")) AndAlso oSteelKneeWallMullDictionary.ContainsKey(oMull) Then
                    dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.SteelKneeWallResponsibility
                End If
            Next oMull

            'Loop until no changes has been made to the mulls that has the same interior mull casing
            bAnyChangeInMullHasBeenMade = True
            ' Spreads SteelKneeWallResponsibility in the same way before the spacer rules of steps
            ' 8 and 9 can claim those mulls.
            Do While bAnyChangeInMullHasBeenMade
                bAnyChangeInMullHasBeenMade = False
                For Each oMull As Mull In oSMG.Mulls
                    If dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasing AndAlso GetInteriorMullCasingInfo_FoundMatchingAdjacent(oMull, dicInteriorMullCasingInfo, MilenixInteriorMullCasingInfo.SteelKneeWallResponsibility) Then
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.SteelKneeWallResponsibility
                        bAnyChangeInMullHasBeenMade = True
                    End If
                Next oMull
            Loop

            '8) Vertical mulls with a slimline casing unit on top
            For Each oMull As Mull In oSMG.Mulls
                ' Step 8 mirrors step 5, using the slimline list and
                ' MullSpacerExteriorResponsibility. Because step 5 ran first, a top window that is
                ' in both lists gives the specialty value.
                If dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasing AndAlso oMull.MullOrientation = MullOrientations.Vertical Then
                    For Each oWin As AWindow In oMull.TopWindows
                        If oSlimLineCasingList.Contains(oWin) Then
                            dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.MullSpacerExteriorResponsibility
                            Exit For
                        End If
                    Next oWin
                End If
            Next oMull

            '9) Horizontal mulls with an outswing floor sill unit at the top of either side
            For Each oMull As Mull In oSMG.Mulls
                ' Step 9 uses the outswing floor-sill list with an allowance of 2.25 plus
                ' ReturnFloorSillOffset. Its comparison is strict, so a window exactly at the
                ' limit does not qualify. Example: with offset 0 and right-side value 40, StartY
                ' 37.75 equals 40 - 2.25 and fails, while 37.8 passes.
                If dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasing AndAlso oMull.MullOrientation = MullOrientations.Horizontal Then
                    Dim dblMullBottomEndYPosition As Single = oMull.EndY
                    For Each oWin As AWindow In oMull.LeftWindows
                        If oWin.StartY < dblMullBottomEndYPosition Then
                            dblMullBottomEndYPosition = oWin.StartY
                        End If
                    Next oWin
                    Dim dblMullRightBottomEndYPosition As Single = oMull.EndY
                    For Each oWin As AWindow In oMull.RightWindows
                        If oWin.StartY < dblMullRightBottomEndYPosition Then
                            dblMullRightBottomEndYPosition = oWin.StartY
                        End If
                    Next oWin
                    For Each oLWin As AWindow In oMull.LeftWindows
                        If oAllWinBottomT100List.Contains(oLWin) Then
                            Dim dblLeftWinOffset As Single = 2.25 + CustomValue("ReturnFloorSillOffset", oLWin.ParentCommon, oLWin)
                            If dblMullRightBottomEndYPosition - dblLeftWinOffset < oLWin.StartY Then
                                dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.MullSpacerExteriorResponsibility
                                Exit For
                            End If
                        End If
                    Next oLWin
                    For Each oRWin As AWindow In oMull.RightWindows
                        If oAllWinBottomT100List.Contains(oRWin) Then
                            Dim dblRightWinOffset As Single = 2.25 + CustomValue("ReturnFloorSillOffset", oRWin.ParentCommon, oRWin)
                            If dblMullBottomEndYPosition - dblRightWinOffset < oRWin.StartY Then
                                dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.MullSpacerExteriorResponsibility
                                Exit For
                            End If
                        End If
                    Next oRWin
                End If
            Next oMull

            'Loop until no changes has been made to the mulls that has the same interior mull casing
            bAnyChangeInMullHasBeenMade = True
            ' Propagates the spacer value. The helper receives the live dictionary, including any
            ' changes made earlier in the same pass.
            Do While bAnyChangeInMullHasBeenMade
                bAnyChangeInMullHasBeenMade = False
                For Each oMull As Mull In oSMG.Mulls
                    If dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasing AndAlso GetInteriorMullCasingInfo_FoundMatchingAdjacent(oMull, dicInteriorMullCasingInfo, MilenixInteriorMullCasingInfo.MullSpacerExteriorResponsibility) Then
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.MullSpacerExteriorResponsibility
                        bAnyChangeInMullHasBeenMade = True
                    End If
                Next oMull
            Loop

            '10) Steel Stiffener with 3-1/2" depth pan or spread mulled
            For Each oMull As Mull In oSMG.Mulls
                ' Step 10 is the last assignment rule: a NoCasing mull with a 3-1/2 depth steel
                ' stiffener or a spread mull option becomes MullJamb. Or evaluates both sides, but
                ' the CurrentAnswer null check sits inside the AndAlso chain of the left side, so
                ' a missing answer only makes that side False.
                If (dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasing) AndAlso (Not oMull.SelectedMullOption Is Nothing) Then
                    If (oMull.SelectedMullOption.BackendName = "Steel Stiffener" AndAlso (Not oMull.CurrentAnswer Is Nothing) AndAlso oMull.CurrentAnswer.BackendName.Contains("3-1/2"" Depth")) Or _
                        (oMull.SelectedMullOption.BackendName = "Spread Mull") Then
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.MullJamb
                    End If
                End If
            Next oMull

            'Loop until no changes has been made to the mulls that has the same interior mull casing
            bAnyChangeInMullHasBeenMade = True
            ' Final propagation, for MullJamb. After it, any mull still at NoCasing had no rule
            ' and no aligned neighbour apply to it.
            Do While bAnyChangeInMullHasBeenMade
                bAnyChangeInMullHasBeenMade = False
                For Each oMull As Mull In oSMG.Mulls
                    If dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasing AndAlso GetInteriorMullCasingInfo_FoundMatchingAdjacent(oMull, dicInteriorMullCasingInfo, MilenixInteriorMullCasingInfo.MullJamb) Then
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.MullJamb
                        bAnyChangeInMullHasBeenMade = True
                    End If
                Next oMull
            Loop

            ' Renames placeholders. NoCasing left after every rule becomes NoCasingTopOnly, and
            ' FullJambUndetermined becomes FullJamb, so this path returns neither of those two
            ' values. NotApplicable and all other values pass through unchanged.
            For Each oMull As Mull In oSMG.Mulls
                Select Case dicInteriorMullCasingInfo(oMull)
                    Case MilenixInteriorMullCasingInfo.NoCasing
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasingTopOnly
                    Case MilenixInteriorMullCasingInfo.FullJambUndetermined
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.FullJamb
                End Select
            Next oMull

        ElseIf intComplementaryWindowCount > 0 Then
            ' Reached when not every window is a non-complementary unit of the tested collection
            ' but at least one window counts as complementary. Other-series windows may also be
            ' present; they fall into the standard or other classes below. The jamb-individually
            ' answer is read once from the first window's ParentWrapping.
            Dim strJambAllUnitsIndividually As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb All Units Individually to Full Jamb Depth", True, "")
            Dim oInswingWinList As New WindowList 'Contains inswing units
            Dim oStandardJambWinList As New WindowList 'Contains units with a standard jamb
            ' bHasDoor is decided over the whole group before any window is classified, because it
            ' changes how every non-inswing window is sorted.
            Dim bHasDoor As Boolean = False
            For Each oDoorWin As AWindow In oSMG.WIDs
                ' The door test here is CC_IsDoor, a different check from the CC_IsExteriorDoor
                ' used for the inswing class.
                If CC_IsDoor(oDoorWin) Then
                    bHasDoor = True
                    Exit For
                End If
            Next oDoorWin
            For Each oWin As AWindow In oSMG.WIDs
                Dim bIsExtDoor As Boolean = CC_IsExteriorDoor(oWin)
                Dim bIsDoorTransom As Boolean = CC_IsSwingingDoorTransom(oWin)
                Dim strModel As String = GetQuestionCurrentBackEndValue(oWin, "Unit", "Model", True, "")
                Dim strUnitOperation As String = GetQuestionCurrentBackEndValue(oWin, "Unit", "Operation", True, "")
                ' Inswing here means an inswing exterior door, or an inswing swinging-door transom
                ' whose model answer is 'Match Inswing Door Profile'.
                If strUnitOperation = "Inswing" And (bIsExtDoor Or (bIsDoorTransom And strModel = "Match Inswing Door Profile")) Then
                    oInswingWinList.Add(oWin)
                End If
                ' The classes never overlap. When the group has any door, every non-inswing window
                ' becomes a standard-jamb window. Without a door, only non-inswing windows whose
                ' basic jamb depth passes the range test below become standard; the rest fall into
                ' the other class.
                If Not oInswingWinList.Contains(oWin) Then
                    If bHasDoor Then
                        oStandardJambWinList.Add(oWin)
                    Else
                        Dim sngBasicJambDepth As Single = CSng(oWin.LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "WoodAddExtensionJambParts_GetBasicJambDepth", New Object() {oWin, False}))
                        ' A window is left out of the standard list only when its basic jamb depth
                        ' is strictly between 0 and 4.5625. Example: a depth of 3.25 leaves the
                        ' window in the other class, while 4.5625, 6 or 0 make it standard.
                        If Not (sngBasicJambDepth > 0 And sngBasicJambDepth < 4.5625) Then
                            oStandardJambWinList.Add(oWin)
                        End If
                    End If
                End If
            Next oWin

            'Find the mulls between inswing exterior doors that line up with mulls between windows
            Dim oJambIndividuallyMullList As New MullList
            ' Builds oJambIndividuallyMullList. Each candidate is a horizontal true mull whose
            ' side windows are all inswing exterior doors of the series named in the test, with no
            ' 'Yes' clad profile. For each candidate, the code collects the other horizontal mulls
            ' that line up with it between windows. The collected mulls, not the door mull itself,
            ' later get a full jamb.
            For Each oMull As Mull In oSMG.Mulls
                If oMull.MullType <> MullTypes.NotAMull AndAlso oMull.MullOrientation = MullOrientations.Horizontal Then
                    ' Starts False, so a mull with no windows on either side never qualifies. The
                    ' loop sets the flag True for each qualifying door, and sets it False and
                    ' stops at the first window that fails.
                    Dim bAllHeritageInswingDoors As Boolean = False
                    Dim oMullWinList As New WindowList
                    ' Left and right windows are joined into one list, so the all-doors test and
                    ' the later span test treat both sides alike.
                    oMullWinList.AddRange(oMull.LeftWindows)
                    oMullWinList.AddRange(oMull.RightWindows)
                    For Each oMullWin As AWindow In oMullWinList
                        Dim strCladProfile As String = GetQuestionCurrentBackEndValue(oMullWin, "Unit", "Clad Profile", True, "")
                        Dim strMullWinOperation As String = GetQuestionCurrentBackEndValue(oMullWin, "Unit", "Operation", True, "")
                        Dim bIsMullWinExtDoor As Boolean = CC_IsExteriorDoor(oMullWin)
                        ' A clad profile answer left blank still passes, because only an exact
                        ' 'Yes' excludes the window.
                        If oMullWin.SeriesName = "Heritage Series" And bIsMullWinExtDoor And strMullWinOperation = "Inswing" And Not (strCladProfile = "Yes") Then
                            bAllHeritageInswingDoors = True
                        Else
                            bAllHeritageInswingDoors = False
                            Exit For
                        End If
                    Next oMullWin
                    If bAllHeritageInswingDoors Then
                        'No other unit may lie across the mull
                        For Each oOtherWin As AWindow In oSMG.WIDs
                            If Not oMullWinList.Contains(oOtherWin) Then
                                Dim sngOverlap As Single = Math.Min(Math.Max(oOtherWin.StartX, oOtherWin.EndX), Math.Max(oMull.StartX, oMull.EndX)) - Math.Max(Math.Min(oOtherWin.StartX, oOtherWin.EndX), Math.Min(oMull.StartX, oMull.EndX))
                                If (oMull.Width > 0 AndAlso Not CommonConstants.SinglesAreEqual(sngOverlap, 0) AndAlso sngOverlap > 0) OrElse _
                                    (oMull.Width = 0 AndAlso Not CommonConstants.SinglesAreEqual(oOtherWin.StartX, oMull.StartX) AndAlso Not CommonConstants.SinglesAreEqual(oOtherWin.EndX, oMull.StartX) AndAlso oOtherWin.StartX < oMull.StartX AndAlso oOtherWin.EndX > oMull.StartX) Then
                                    bAllHeritageInswingDoors = False
                                    Exit For
                                End If
                            End If
                        Next oOtherWin
                    End If
                    ' Every other horizontal true mull that overlaps the candidate must both line
                    ' up with it and join only qualifying windows. One failure drops the whole
                    ' candidate along with its collected matches.
                    If bAllHeritageInswingDoors Then
                        Dim oMatchingMullList As New MullList
                        For Each oOtherMull As Mull In oSMG.Mulls
                            ' The comparison covers every other horizontal true mull in the group,
                            ' including ones beyond other windows. NotAMull entries and vertical
                            ' mulls are ignored.
                            If oOtherMull IsNot oMull AndAlso oOtherMull.MullType <> MullTypes.NotAMull AndAlso oOtherMull.MullOrientation = MullOrientations.Horizontal Then
                                Dim sngOtherOverlap As Single = Math.Min(Math.Max(oOtherMull.StartX, oOtherMull.EndX), Math.Max(oMull.StartX, oMull.EndX)) - Math.Max(Math.Min(oOtherMull.StartX, oOtherMull.EndX), Math.Min(oMull.StartX, oMull.EndX))
                                ' Four cases count as overlap. Both mulls have width and share a
                                ' positive span; both have zero width at the same StartX; this
                                ' mull has zero width and lies strictly inside the other; or the
                                ' other has zero width and lies strictly inside this one. Mulls
                                ' that do not overlap are ignored.
                                If (oMull.Width > 0 AndAlso oOtherMull.Width > 0 AndAlso Not CommonConstants.SinglesAreEqual(sngOtherOverlap, 0) AndAlso sngOtherOverlap > 0) OrElse _
                                    (oMull.Width = 0 AndAlso oOtherMull.Width = 0 AndAlso CommonConstants.SinglesAreEqual(oMull.StartX, oOtherMull.StartX)) OrElse _
                                    (oMull.Width = 0 AndAlso Not CommonConstants.SinglesAreEqual(oOtherMull.StartX, oMull.StartX) AndAlso Not CommonConstants.SinglesAreEqual(oOtherMull.EndX, oMull.StartX) AndAlso oOtherMull.StartX < oMull.StartX AndAlso oOtherMull.EndX > oMull.StartX) OrElse _
                                    (oOtherMull.Width = 0 AndAlso Not CommonConstants.SinglesAreEqual(oMull.StartX, oOtherMull.StartX) AndAlso Not CommonConstants.SinglesAreEqual(oMull.EndX, oOtherMull.StartX) AndAlso oMull.StartX < oOtherMull.StartX AndAlso oMull.EndX > oOtherMull.StartX) Then
                                    'The mulls overlap: they must line up and join only Heritage Series windows without clad profile
                                    If CommonConstants.SinglesAreEqual(oMull.StartX, CSng(oOtherMull.StartX + 0.125)) And CommonConstants.SinglesAreEqual(oMull.EndX, CSng(oOtherMull.EndX - 0.125)) Then
                                        ' Reached only when the door mull is inset exactly 0.125
                                        ' from the overlapping mull at both ends. Example: an
                                        ' overlapping mull spanning 0..36 needs the door mull at
                                        ' 0.125..35.875.
                                        Dim oOtherMullWinList As New WindowList
                                        oOtherMullWinList.AddRange(oOtherMull.LeftWindows)
                                        oOtherMullWinList.AddRange(oOtherMull.RightWindows)
                                        For Each oOtherMullWin As AWindow In oOtherMullWinList
                                            Dim strOtherCladProfile As String = GetQuestionCurrentBackEndValue(oOtherMullWin, "Unit", "Clad Profile", True, "")
                                            Dim bIsOtherExtDoor As Boolean = CC_IsExteriorDoor(oOtherMullWin)
                                            ' Each window of the lined-up mull must be of the
                                            ' series named in the test, must not be an exterior
                                            ' door, and must not have a 'Yes' clad profile. A
                                            ' lined-up mull with no windows adds nothing but does
                                            ' not fail the candidate.
                                            If oOtherMullWin.SeriesName = "Heritage Series" And Not bIsOtherExtDoor And Not (strOtherCladProfile = "Yes") Then
                                                If Not oMatchingMullList.Contains(oOtherMull) Then
                                                    oMatchingMullList.Add(oOtherMull)
                                                End If
                                            Else
                                                bAllHeritageInswingDoors = False
                                                Exit For
                                            End If
                                        Next oOtherMullWin
                                    Else
                                        ' A mull that overlaps but is not inset by exactly 0.125
                                        ' at both ends rejects the candidate.
                                        bAllHeritageInswingDoors = False
                                    End If
                                End If
                            End If
                            ' Stops checking further mulls once the candidate has failed.
                            If Not bAllHeritageInswingDoors Then
                                Exit For
                            End If
                        Next oOtherMull
                        ' Only a candidate that passed every check and found at least one lined-up
                        ' mull contributes. A door mull with no overlapping window mull adds
                        ' nothing.
                        If bAllHeritageInswingDoors AndAlso oMatchingMullList.Count > 0 Then
                            oJambIndividuallyMullList.AddRangeUnique(oMatchingMullList)
                        End If
                    End If
                End If
            Next oMull

            'Count the inswing, standard jamb and other units on both sides of each true mull
            For Each oMull As Mull In oSMG.Mulls
                ' Each side's windows are sorted by list membership with inswing first, then
                ' standard jamb. A window in neither list counts as other.
                If oMull.MullType <> MullTypes.NotAMull Then
                    Dim intNumofInswingLeftTopWins As Integer = 0
                    Dim intNumofInswingRightBottomWins As Integer = 0
                    Dim intNumofStandardLeftTopWins As Integer = 0
                    Dim intNumofStandardRightBottomWins As Integer = 0
                    Dim intNumofOtherLeftTopWins As Integer = 0
                    Dim intNumofOtherRightBottomWins As Integer = 0
                    Select Case oMull.MullOrientation
                        Case MullOrientations.Vertical
                            If oMull.TopWindows.Count > 0 Then
                                For Each oWin As AWindow In oMull.TopWindows
                                    If oInswingWinList.Contains(oWin) Then
                                        intNumofInswingLeftTopWins += 1
                                    ElseIf oStandardJambWinList.Contains(oWin) Then
                                        intNumofStandardLeftTopWins += 1
                                    Else
                                        intNumofOtherLeftTopWins += 1
                                    End If
                                Next oWin
                            End If
                            If oMull.BottomWindows.Count > 0 Then
                                For Each oWin As AWindow In oMull.BottomWindows
                                    If oInswingWinList.Contains(oWin) Then
                                        intNumofInswingRightBottomWins += 1
                                    ElseIf oStandardJambWinList.Contains(oWin) Then
                                        intNumofStandardRightBottomWins += 1
                                    Else
                                        intNumofOtherRightBottomWins += 1
                                    End If
                                Next oWin
                            End If
                        Case MullOrientations.Horizontal
                            If oMull.LeftWindows.Count > 0 Then
                                For Each oWin As AWindow In oMull.LeftWindows
                                    If oInswingWinList.Contains(oWin) Then
                                        intNumofInswingLeftTopWins += 1
                                    ElseIf oStandardJambWinList.Contains(oWin) Then
                                        intNumofStandardLeftTopWins += 1
                                    Else
                                        intNumofOtherLeftTopWins += 1
                                    End If
                                Next oWin
                            End If
                            If oMull.RightWindows.Count > 0 Then
                                For Each oWin As AWindow In oMull.RightWindows
                                    If oInswingWinList.Contains(oWin) Then
                                        intNumofInswingRightBottomWins += 1
                                    ElseIf oStandardJambWinList.Contains(oWin) Then
                                        intNumofStandardRightBottomWins += 1
                                    Else
                                        intNumofOtherRightBottomWins += 1
                                    End If
                                Next oWin
                            End If
                    End Select
                    Dim bFullJamb As Boolean = False
                    Dim bFullJambIfNoCasing As Boolean = False
                    ' bFullJamb forces a full jamb regardless of the windows. It is set either
                    ' when the caller asked for the jamb-all-units answer to be honoured and that
                    ' answer is 'Yes (Optional)', or when the mull was collected above.
                    If (bCheckJambIndividuallyQA And strJambAllUnitsIndividually = "Yes (Optional)") Or oJambIndividuallyMullList.Contains(oMull) Then
                        bFullJamb = True
                    End If
                    ' A 5-1/2 or 6-1/2 depth steel stiffener also forces a full jamb. A 4-1/2
                    ' depth answer that also contains the 1/2 steel text forces one only if the
                    ' mull would otherwise get NoCasing.
                    If Not (oMull.SelectedMullOption Is Nothing) AndAlso oMull.SelectedMullOptionBackendName = "Steel Stiffener" AndAlso Not (oMull.CurrentAnswer Is Nothing) Then
                        If oMull.CurrentAnswer.BackendName.Contains("5-1/2"" Depth") Or oMull.CurrentAnswer.BackendName.Contains("6-1/2"" Depth") Then
                            bFullJamb = True
                        ElseIf oMull.CurrentAnswer.BackendName.Contains("4-1/2"" Depth") And oMull.CurrentAnswer.BackendName.Contains("1/2"" Steel") Then
                            bFullJambIfNoCasing = True
                        End If
                    End If
                    ' Priority order: any inswing window or a forcing flag gives
                    ' FullJambToFullDepth; then any standard-jamb window gives StandardJamb; then
                    ' other windows give NoCasing unless the 4-1/2 rule applies. Example: one
                    ' inswing door beside two standard windows gives FullJambToFullDepth. A true
                    ' mull with no windows and no forcing flag stays NotApplicable, and
                    ' bFullJambIfNoCasing alone cannot change that.
                    If (intNumofInswingLeftTopWins + intNumofInswingRightBottomWins > 0) Or bFullJamb Then
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.FullJambToFullDepth
                    ElseIf intNumofStandardLeftTopWins + intNumofStandardRightBottomWins > 0 Then
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.StandardJamb
                    ElseIf intNumofOtherLeftTopWins + intNumofOtherRightBottomWins > 0 Then
                        If bFullJambIfNoCasing Then
                            dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.FullJambToFullDepth
                        Else
                            dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasing
                        End If
                    End If
                End If
            Next oMull

            'Loop until no changes has been made to the mulls that line up with a full jamb mull
            Dim bAnyChangeInMullHasBeenMade As Boolean = True
            ' Spreads full jambs with the same between-two-windows test used on the first path.
            ' Each change leaves NoCasing or StandardJamb for good, so the loop ends after at most
            ' Mulls.Count changing passes.
            Do While bAnyChangeInMullHasBeenMade
                bAnyChangeInMullHasBeenMade = False
                For Each oMull As Mull In oSMG.Mulls
                    Dim bMatchesFullJamb As Boolean = False
                    ' Unlike the first path, StandardJamb mulls can also be lifted here, so full
                    ' depth wins over a standard jamb wherever the two line up.
                    If dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasing Or dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.StandardJamb Then
                        Select Case oMull.MullOrientation
                            Case MullOrientations.Vertical
                                If oMull.TopWindows.Count > 1 Then
                                    For Each oWin As AWindow In oMull.TopWindows
                                        If oWin.LeftMulls.Count > 0 Then
                                            For Each oSideMull As Mull In oWin.LeftMulls
                                                If dicInteriorMullCasingInfo.ContainsKey(oSideMull) AndAlso dicInteriorMullCasingInfo(oSideMull).ToString().StartsWith("Full") Then
                                                    For Each oOtherWin As AWindow In oMull.TopWindows
                                                        If oWin IsNot oOtherWin AndAlso oOtherWin.RightMulls.Count > 0 Then
                                                            For Each oOtherSideMull As Mull In oOtherWin.RightMulls
                                                                If oOtherSideMull Is oSideMull Then
                                                                    bMatchesFullJamb = True
                                                                End If
                                                            Next oOtherSideMull
                                                        End If
                                                    Next oOtherWin
                                                End If
                                            Next oSideMull
                                        End If
                                    Next oWin
                                End If
                                If oMull.BottomWindows.Count > 1 Then
                                    For Each oWin As AWindow In oMull.BottomWindows
                                        If oWin.LeftMulls.Count > 0 Then
                                            For Each oSideMull As Mull In oWin.LeftMulls
                                                If dicInteriorMullCasingInfo.ContainsKey(oSideMull) AndAlso dicInteriorMullCasingInfo(oSideMull).ToString().StartsWith("Full") Then
                                                    For Each oOtherWin As AWindow In oMull.BottomWindows
                                                        If oWin IsNot oOtherWin AndAlso oOtherWin.RightMulls.Count > 0 Then
                                                            For Each oOtherSideMull As Mull In oOtherWin.RightMulls
                                                                If oOtherSideMull Is oSideMull Then
                                                                    bMatchesFullJamb = True
                                                                End If
                                                            Next oOtherSideMull
                                                        End If
                                                    Next oOtherWin
                                                End If
                                            Next oSideMull
                                        End If
                                    Next oWin
                                End If
                            Case MullOrientations.Horizontal
                                If oMull.LeftWindows.Count > 1 Then
                                    For Each oWin As AWindow In oMull.LeftWindows
                                        If oWin.TopMulls.Count > 0 Then
                                            For Each oSideMull As Mull In oWin.TopMulls
                                                If dicInteriorMullCasingInfo.ContainsKey(oSideMull) AndAlso dicInteriorMullCasingInfo(oSideMull).ToString().StartsWith("Full") Then
                                                    For Each oOtherWin As AWindow In oMull.LeftWindows
                                                        If oWin IsNot oOtherWin AndAlso oOtherWin.BottomMulls.Count > 0 Then
                                                            For Each oOtherSideMull As Mull In oOtherWin.BottomMulls
                                                                If oOtherSideMull Is oSideMull Then
                                                                    bMatchesFullJamb = True
                                                                End If
                                                            Next oOtherSideMull
                                                        End If
                                                    Next oOtherWin
                                                End If
                                            Next oSideMull
                                        End If
                                    Next oWin
                                End If
                                If oMull.RightWindows.Count > 1 Then
                                    For Each oWin As AWindow In oMull.RightWindows
                                        If oWin.TopMulls.Count > 0 Then
                                            For Each oSideMull As Mull In oWin.TopMulls
                                                If dicInteriorMullCasingInfo.ContainsKey(oSideMull) AndAlso dicInteriorMullCasingInfo(oSideMull).ToString().StartsWith("Full") Then
                                                    For Each oOtherWin As AWindow In oMull.RightWindows
                                                        If oWin IsNot oOtherWin AndAlso oOtherWin.BottomMulls.Count > 0 Then
                                                            For Each oOtherSideMull As Mull In oOtherWin.BottomMulls
                                                                If oOtherSideMull Is oSideMull Then
                                                                    bMatchesFullJamb = True
                                                                End If
                                                            Next oOtherSideMull
                                                        End If
                                                    Next oOtherWin
                                                End If
                                            Next oSideMull
                                        End If
                                    Next oWin
                                End If
                        End Select
                    End If
                    If bMatchesFullJamb Then
                        ' This path has no flush variant: every spread full jamb becomes
                        ' FullJambToFullDepth.
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.FullJambToFullDepth
                        bAnyChangeInMullHasBeenMade = True
                    End If
                Next oMull
            Loop

            'Loop until no changes has been made to the mulls that line up with a standard jamb mull
            bAnyChangeInMullHasBeenMade = True
            ' Runs after the full-jamb spreading, so only mulls still at NoCasing can pick up a
            ' standard jamb. A mull lifted to full depth is never pulled back down.
            Do While bAnyChangeInMullHasBeenMade
                bAnyChangeInMullHasBeenMade = False
                For Each oMull As Mull In oSMG.Mulls
                    Dim bMatchesStandardJamb As Boolean = False
                    If dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasing Then
                        Select Case oMull.MullOrientation
                            Case MullOrientations.Vertical
                                If oMull.TopWindows.Count > 1 Then
                                    For Each oWin As AWindow In oMull.TopWindows
                                        If oWin.LeftMulls.Count > 0 Then
                                            For Each oSideMull As Mull In oWin.LeftMulls
                                                ' The 'Standard' prefix matches both StandardJamb
                                                ' and StandardJambMatched, so a mull set in this
                                                ' loop can spread to its own aligned neighbours in
                                                ' later passes.
                                                If dicInteriorMullCasingInfo.ContainsKey(oSideMull) AndAlso dicInteriorMullCasingInfo(oSideMull).ToString().StartsWith("Standard") Then
                                                    For Each oOtherWin As AWindow In oMull.TopWindows
                                                        If oWin IsNot oOtherWin AndAlso oOtherWin.RightMulls.Count > 0 Then
                                                            For Each oOtherSideMull As Mull In oOtherWin.RightMulls
                                                                If oOtherSideMull Is oSideMull Then
                                                                    bMatchesStandardJamb = True
                                                                End If
                                                            Next oOtherSideMull
                                                        End If
                                                    Next oOtherWin
                                                End If
                                            Next oSideMull
                                        End If
                                    Next oWin
                                End If
                                If oMull.BottomWindows.Count > 1 Then
                                    For Each oWin As AWindow In oMull.BottomWindows
                                        If oWin.LeftMulls.Count > 0 Then
                                            For Each oSideMull As Mull In oWin.LeftMulls
                                                If dicInteriorMullCasingInfo.ContainsKey(oSideMull) AndAlso dicInteriorMullCasingInfo(oSideMull).ToString().StartsWith("Standard") Then
                                                    For Each oOtherWin As AWindow In oMull.BottomWindows
                                                        If oWin IsNot oOtherWin AndAlso oOtherWin.RightMulls.Count > 0 Then
                                                            For Each oOtherSideMull As Mull In oOtherWin.RightMulls
                                                                If oOtherSideMull Is oSideMull Then
                                                                    bMatchesStandardJamb = True
                                                                End If
                                                            Next oOtherSideMull
                                                        End If
                                                    Next oOtherWin
                                                End If
                                            Next oSideMull
                                        End If
                                    Next oWin
                                End If
                            Case MullOrientations.Horizontal
                                If oMull.LeftWindows.Count > 1 Then
                                    For Each oWin As AWindow In oMull.LeftWindows
                                        If oWin.TopMulls.Count > 0 Then
                                            For Each oSideMull As Mull In oWin.TopMulls
                                                If dicInteriorMullCasingInfo.ContainsKey(oSideMull) AndAlso dicInteriorMullCasingInfo(oSideMull).ToString().StartsWith("Standard") Then
                                                    For Each oOtherWin As AWindow In oMull.LeftWindows
                                                        If oWin IsNot oOtherWin AndAlso oOtherWin.BottomMulls.Count > 0 Then
                                                            For Each oOtherSideMull As Mull In oOtherWin.BottomMulls
                                                                If oOtherSideMull Is oSideMull Then
                                                                    bMatchesStandardJamb = True
                                                                End If
                                                            Next oOtherSideMull
                                                        End If
                                                    Next oOtherWin
                                                End If
                                            Next oSideMull
                                        End If
                                    Next oWin
                                End If
                                If oMull.RightWindows.Count > 1 Then
                                    For Each oWin As AWindow In oMull.RightWindows
                                        If oWin.TopMulls.Count > 0 Then
                                            For Each oSideMull As Mull In oWin.TopMulls
                                                If dicInteriorMullCasingInfo.ContainsKey(oSideMull) AndAlso dicInteriorMullCasingInfo(oSideMull).ToString().StartsWith("Standard") Then
                                                    For Each oOtherWin As AWindow In oMull.RightWindows
                                                        If oWin IsNot oOtherWin AndAlso oOtherWin.BottomMulls.Count > 0 Then
                                                            For Each oOtherSideMull As Mull In oOtherWin.BottomMulls
                                                                If oOtherSideMull Is oSideMull Then
                                                                    bMatchesStandardJamb = True
                                                                End If
                                                            Next oOtherSideMull
                                                        End If
                                                    Next oOtherWin
                                                End If
                                            Next oSideMull
                                        End If
                                    Next oWin
                                End If
                        End Select
                    End If
                    If bMatchesStandardJamb Then
                        ' A spread standard jamb is recorded as StandardJambMatched. Because that
                        ' value is no longer NoCasing, the mull is not tested again, which lets
                        ' the loop end.
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.StandardJambMatched
                        bAnyChangeInMullHasBeenMade = True
                    End If
                Next oMull
            Loop

            ' Renames placeholders. Remaining NoCasing becomes NoCasingComplementary, StandardJamb
            ' becomes StandardJambMatched, and FullJambUndetermined becomes FullJambToFullDepth,
            ' so this path returns none of those three values.
            For Each oMull As Mull In oSMG.Mulls
                Select Case dicInteriorMullCasingInfo(oMull)
                    Case MilenixInteriorMullCasingInfo.NoCasing
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.NoCasingComplementary
                    Case MilenixInteriorMullCasingInfo.StandardJamb
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.StandardJambMatched
                    Case MilenixInteriorMullCasingInfo.FullJambUndetermined
                        dicInteriorMullCasingInfo(oMull) = MilenixInteriorMullCasingInfo.FullJambToFullDepth
                End Select
            Next oMull
        End If
        ' When neither path ran, every mull still holds the NotApplicable default seeded at the
        ' start.
        Return dicInteriorMullCasingInfo
    End Function

End Class
