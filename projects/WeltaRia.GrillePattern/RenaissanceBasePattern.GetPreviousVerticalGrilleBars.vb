Imports WeltaRia
Imports WeltaRia.BasePatternLibrary
Imports System.Math

Partial Public MustInherit Class RenaissanceBasePattern
    Inherits PatternLibrary

#Region " Overrides Function GetPreviousHBars() "
    ''' <summary>
    ''' Collects the x positions of vertical bars this glass should line up with: bars in
    ''' earlier windows, midpoints of gaps between separated glasses, and midpoints between
    ''' windows in neighbouring columns. Each result is a vertical NormalBar, and positions
    ''' already listed are not added again. Without a grilleEngine the list comes back empty.
    ''' </summary>
    Public Overridable Function GetPreviousVerticalGrilleBars(ByVal oGlass As Glass) As WeltaRia.GrilleBarList
        Dim oPrevBars As WeltaRia.GrilleBarList = New WeltaRia.GrilleBarList()
        Dim oBar, oBB As WeltaRia.GrilleBar
        Dim oWall As Window
        Dim i, j, k As Integer
        Dim bValid, bVal As Boolean
        Dim oJoineryInfoRenaissance As JoineryInfoRenaissance
        Dim oG As Glass = Nothing
        Dim oGNW As Glass
        Dim oGNE As Glass

        Dim fDist, fBND, fBSD As Single
        Dim fWinDOStartX, fWinDOStartY, fWinDOEndX, farDOEndX As Single
        Dim fNBX, fNBY, fTest1 As Single
        Dim bHasPrevBars As Boolean

        oGNW = Nothing
        oGNE = Nothing

        oJoineryInfoRenaissance = GetJoineryTypeForPatternRenaissance(oGlass)

        '-----------Determine if the previous Grille Bar lines are present----

        'Check to see if there is a grille engine first.
        If Not grilleEngine Is Nothing Then
            'Look through all of the windows preceeding the window on which the pattern resides
            'The first loop will look at windows only and find previous bars
            For Each oWall In grilleEngine.Windows
                ' A window without a pattern has no bars to borrow but is still checked for
                ' gaps between its glasses.
                If oWall.GrillePattern Is Nothing Then GoTo GetExteriorWall
                'Find a glass to the west of the current glass
                For Each oG In oWall.glass
                    ' Only glasses met before oGlass in this window are searched. Reaching
                    ' oGlass also ends the window loop at the label below.
                    If oG Is oGlass Then
                        Exit For
                    Else
                        'Check to see if the glass is directly or almost above the current glass
                        fWinDOStartX = oWall.StartX
                        fWinDOEndX = fWinDOStartX + oWall.Width

                        'Determine if any previous barlines are in the window
                        For Each oBar In oWall.GrillePattern.GrilleBars
                            ' A bar counts for glass oG only when its midpoint lies strictly
                            ' inside oG's opening. For example, a bar from (10,0) to (10,40)
                            ' has its midpoint at (10,20).
                            bHasPrevBars = True
                            'Does the barline cross through the middle of the glass?
                            fNBX = oBar.DrawStartX + (oBar.DrawEndX - oBar.DrawStartX) / 2
                            If fNBX > oG.DOStartX And fNBX < oG.DOStartX + oG.DOWidth Then
                                fNBY = oBar.DrawStartY + (oBar.DrawEndY - oBar.DrawStartY) / 2
                                If fNBY > oG.DOStartY And fNBY < oG.DOStartY + oG.DOHeight Then
                                Else
                                    bHasPrevBars = False
                                End If
                            Else
                                bHasPrevBars = False
                            End If

                            If bHasPrevBars Then
                                ' Kept bars are vertical (equal start and end x to two
                                ' decimals), of NormalBar type, and strictly inside oGlass's
                                ' width.
                                If Round(oBar.DrawStartX, 2) = Round(oBar.DrawEndX, 2) Then
                                    If (oGlass.DOStartX < oBar.DrawStartX And oGlass.DOStartX + oGlass.DOWidth > oBar.DrawStartX) AndAlso oBar.GrilleBarType = GrilleBarTypes.NormalBar Then
                                        bVal = False
                                        For Each oBB In oPrevBars
                                            ' This duplicate test rounds to whole units, unlike
                                            ' the two-decimal tests further down, so bars less
                                            ' than a unit apart count as one.
                                            If Round(oBB.DrawStartX) = Round(oBar.DrawStartX) Then
                                                bVal = True
                                                Exit For
                                            End If
                                        Next oBB
                                        If Not bVal Then
                                            oPrevBars.Add(oBar)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
' Reached after the glass scan, or directly for windows without a pattern.
GetExteriorWall:
                'Determine if there are new windows to connect previous grille bars to
                '1. Determine if there are at least two glass to the west of the grid line in the new wall
                '2. If there is a set of two, then find the shortest of the two that has glass to its right
                '3. Verify that there is no glass in between the two glasses.
                If oG Is oGlass Then Exit For
                If oWall.glass.Count > 1 Then
                    For k = 0 To oWall.glass.Count - 1
                        For j = k + 1 To oWall.glass.Count - 1
                            bValid = False
                            ' Two glasses form a pair only when one ends before the other
                            ' starts, and oGNW is the left one. Overlapping glasses set
                            ' bValid, which here means the pair is rejected.
                            If oWall.glass(k).DOStartX + oWall.glass(k).DOWidth < oWall.glass(j).DOStartX Then
                                oGNW = oWall.glass(k)
                                oGNE = oWall.glass(j)

                            ElseIf oWall.glass(j).DOStartX + oWall.glass(j).DOWidth < oWall.glass(k).DOStartX Then
                                oGNW = oWall.glass(j)
                                oGNE = oWall.glass(k)
                            Else
                                bValid = True
                            End If

                            If bValid = False Then
                                ' The pair is also rejected when any glass of this pattern's
                                ' own glass collection lies wholly between them.
                                For i = 0 To glass.Count - 1
                                    If oGNW.DOStartX + oGNW.DOWidth < glass(i).DOStartX And glass(i).DOStartX + glass(i).DOWidth < oGNE.DOStartX Then
                                        bValid = True
                                    End If
                                Next
                            End If

                            If Not bValid Then
                                'There is a connecting glass, check to see if the previous gridline intersects the
                                'glass that is supposed to be lined up.
                                fTest1 = oGNW.DOStartX + oGNW.DOWidth + (oGNE.DOStartX - (oGNW.DOStartX + oGNW.DOWidth)) / 2
                                ' fTest1 is the middle of the gap between the pair. A left
                                ' glass ending at 20 and a right one starting at 24 give 22.
                                ' It becomes a bar only when that point falls strictly inside
                                ' oGlass.
                                If fTest1 > oGlass.DOStartX And fTest1 < oGlass.DOStartX + oGlass.DOWidth Then
                                    bVal = False
                                    'This is the way the previous gridline should be drawn
                                    For Each oBB In oPrevBars
                                        If Round(oBB.DrawStartX, 2) = Round(fTest1, 2) Then
                                            bVal = True
                                            Exit For
                                        End If
                                    Next oBB
                                    If Not bVal Then
                                        'Create a new grille bar and add it to the list of bars to return out of this function
                                        oBar = New WeltaRia.GrilleBar()
                                        oBar.GrilleBarType = GrilleBarTypes.NormalBar
                                        oBar.DrawStartX = fTest1
                                        oBar.DrawEndX = fTest1
                                        oPrevBars.Add(oBar)
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If
            Next

            'The below loop will draw grille bar lines in between full height windows only
            k = 1
            ' k indexes the window after oWall, so windows are paired in list order and the
            ' last window has no partner.
            For Each oWall In grilleEngine.Windows
                Dim oNextWall As AWindow
                If k <= (grilleEngine.Windows.Count - 1) Then
                    oNextWall = grilleEngine.Windows(k)
                    'Does the current window have a full height glass next to it in the next window?
                    If oWall.GridPositions(0).Column + 1 = oNextWall.GridPositions(0).Column Then
                        ' Only windows in consecutive grid columns, judged by their first grid
                        ' position, count. The bar goes in the middle of the gap between them:
                        ' a window from 0 with width 30 next to one starting at 34 gives 32.
                        fTest1 = oWall.StartX + oWall.Width + (oNextWall.StartX - oWall.StartX - oWall.Width) / 2
                        If oGlass.DOStartX < fTest1 And oGlass.DOStartX + oGlass.DOWidth > fTest1 Then
                            bVal = False
                            'This is the way the previous gridline should be drawn
                            For Each oBB In oPrevBars
                                If Round(oBB.DrawStartX, 2) = Round(fTest1, 2) Then
                                    bVal = True
                                    Exit For
                                End If
                            Next oBB
                            If Not bVal Then
                                'Create a new grille bar and add it to the list of bars to return out of this function
                                oBar = New WeltaRia.GrilleBar()
                                oBar.DrawStartX = fTest1
                                oBar.DrawEndX = fTest1
                                oBar.GrilleBarType = GrilleBarTypes.NormalBar
                                oPrevBars.Add(oBar)
                            End If
                        End If
                    End If
                End If
                k += 1
            Next

            ' Adjusted alignment replaces the collected positions with a set mirrored about
            ' the window centre.
            If oJoineryInfoRenaissance.VerticalAlignment = VerticalAlignmentOptions.Adjusted_Alignment_For_Non_Symmetrical_Alignment Then
                oPrevBars = GetAdjustedAlignmentPreviousBars(oGlass, oPrevBars, oJoineryInfoRenaissance)
            End If
        End If

        'First check to see if there are any vertical bar locations for the 3 and 4 wide window types
        oPrevBars = GetCustomPreviousBars(oGlass, oPrevBars, oJoineryInfoRenaissance)

        Return oPrevBars
    End Function

    ''' <summary>
    ''' Turns each selected connection point strictly inside the glass's width into a vertical
    ''' NormalBar at its x. Empty entries are skipped, y is not checked and duplicates are kept.
    ''' </summary>
    Public Overridable Function GetPreviousPoints(ByVal oGlass As Glass) As WeltaRia.GrilleBarList
        Dim oPrevBars As New WeltaRia.GrilleBarList
        Dim oBar As WeltaRia.GrilleBar
        Dim oPoint As WeltaRia.Point

        'Check to see which points are on the left and right sides of the glass
        For Each oPoint In SelectedConnectionPoints
            If Not oPoint Is Nothing Then
                If oPoint.X > oGlass.DOStartX And oPoint.X < oGlass.DOStartX + oGlass.DOWidth Then
                    oBar = New WeltaRia.GrilleBar()
                    oBar.DrawStartX = oPoint.X
                    oBar.DrawEndX = oPoint.X
                    oBar.GrilleBarType = GrilleBarTypes.NormalBar
                    oPrevBars.Add(oBar)
                End If
            End If
        Next
        Return oPrevBars
    End Function

    Public Overridable Function ValidatePreviousGrilleBars(ByVal oGlass As Glass, ByVal oGBs As WeltaRia.GrilleBarList, ByRef NumWideHigh As Int32, Optional ByRef NumRad As Int32 = 0) As Boolean
        'This function will make sure that the locations that the prev grille bars are in is uniform and consistent
        'Meaning that the previous grille bar locations all make sense as an aligned grid
        Dim bValid As Boolean
        Dim AwindyE, WinWidth As Single
        Dim SpaceForBars As Single
        Dim lvl As Int32
        Dim CurrI As Int32
        Dim oJoineryInfoRenaissance As JoineryInfoRenaissance
        Dim oBar, oLoopBar As WeltaRia.GrilleBar
        Dim fCompLoc, barthick As Single
        Dim bCloseToStile As Boolean
        Dim bHalve As Boolean
        Dim oAn As Answer
        Dim fWinPV, fWinNC As Single

        oJoineryInfoRenaissance = GetJoineryTypeForPatternRenaissance(oGlass)

        ' An empty list returns False and leaves NumWideHigh untouched.
        If oGBs.Count > 0 Then
            Dim minDist As Single
            minDist = grilleapp.MinDistance
            barthick = grilleapp.BarThickness
            ' The list stays valid until a pair closer than minDist is found. The first bar's
            ' type decides the axis for all bars: a list headed by a HorizontalBar is checked
            ' on DrawStartY only.
            bValid = True
            'Grab the Width and height of the window openning
            If oGBs.Item(0).GrilleBarType = GrilleBarTypes.HorizontalBar Then
                GetDOHeight(oGlass, window, fWinPV, AwindyE, oJoineryInfoRenaissance)

                'Check to see that the grillebars are aligned
                For Each oBar In oGBs
                    'Get the Start Location of the barline
                    fCompLoc = oBar.DrawStartY

                    'Look through all of the bar lines to see how much space is in between them
                    For Each oLoopBar In oGBs
                        ' Each pair is compared twice, once from each side. A bar is skipped
                        ' against itself by reference.
                        If oLoopBar Is oBar Then
                        Else
                            'Check to see if they are too close together
                            If Abs(fCompLoc - oLoopBar.DrawStartY) < minDist Then
                                bValid = False
                                Exit For
                            End If
                        End If
                    Next

                    If Not bValid Then Exit For
                Next
                'Return the number wide and high
                NumWideHigh = oGBs.Count
            Else
                GetDOWidth(oGlass, window, fWinNC, WinWidth, oJoineryInfoRenaissance)

                'Check to see that the grillebars are aligned
                For Each oBar In oGBs
                    'Get the Start Location of the barline
                    fCompLoc = oBar.DrawStartX

                    'Look through all of the bar lines to see how much space is in between them
                    For Each oLoopBar In oGBs
                        If oLoopBar Is oBar Then
                        Else
                            'Check to see if they are too close together
                            If Abs(fCompLoc - oLoopBar.DrawStartX) < minDist Then
                                bValid = False
                                Exit For
                            End If
                        End If
                    Next

                    If Not bValid Then Exit For
                Next

                If bValid Then
                    lvl = oGBs.Count
                    'Check to see if the windows are of an odd numbered window type
                    Select Case window.WindowType
                        Case WindowTypes.EllipseHigh8, WindowTypes.EllipseLow8, WindowTypes.EllipseHigh3_8, WindowTypes.EllipseLow3_8, WindowTypes.TopDome8, WindowTypes.BottomDome8, WindowTypes.RobertE, WindowTypes.TriangleRobert, WindowTypes.BayRed11
                            bHalve = True
                        Case Else
                            'There are no other alternative for 3 wides
                    End Select

                    Select Case window.WindowType
                        'The odd number 3 wide window types 
                        Case WindowTypes.RobertE
                            ' A RobertE with TwoWideVisible and exactly one bar is counted as
                            ' a plain window.
                            If oJoineryInfoRenaissance.TwoWideVisible AndAlso lvl = 1 Then
                                'If there are no internal grille bars that are dependant on the number wide and high
                                'Meaning that it is no longer set to the off state.
                                bHalve = False
                            End If
                        Case Else
                    End Select

                    ' For these types only bars in the left half are counted, and each adds
                    ' two. A bar whose thickness straddles the centre then adds two more,
                    ' otherwise one is added. Example: opening from 0, width 60, bar thickness
                    ' 1, bars at 10 and 20 gives 2 + 2 + 1 = 5. Other types have one more lite
                    ' than bars, so 2 bars give 3.
                    If bHalve Then
                        'Validate that the grille bars needed to meet the window type criteria
                        'Check to see if the grille bars are one the same side as each other
                        CurrI = 0
                        bCloseToStile = False

                        For Each oBar In oGBs
                            Select Case window.WindowType
                                Case WindowTypes.RobertE, WindowTypes.EllipseHigh8, WindowTypes.EllipseLow8, WindowTypes.EllipseHigh3_8, WindowTypes.EllipseLow3_8
                                    'Check to see if there is a half height glass to half of the window
                                    If oBar.DrawStartX > fWinNC And oBar.DrawStartX < fWinNC + WinWidth / 2 - (oGlass.DOStartY - window.StartY) Then
                                        CurrI += 2
                                    ElseIf oBar.DrawStartX - barthick / 2 < fWinNC + WinWidth / 2 And oBar.DrawStartX + barthick / 2 > fWinNC + WinWidth / 2 Then
                                        bCloseToStile = True
                                    End If
                                Case WindowTypes.TriangleRobert, WindowTypes.BayRed11
                                    'Bottom left or top left
                                    If oBar.DrawStartX > fWinNC And oBar.DrawStartX < fWinNC + WinWidth / 2 Then
                                        CurrI += 2
                                    ElseIf oBar.DrawStartX - barthick / 2 < fWinNC + WinWidth / 2 And oBar.DrawStartX + barthick / 2 > fWinNC + WinWidth / 2 Then
                                        bCloseToStile = True
                                    End If
                                Case Else
                                    ' Other halved shapes stop one bar thickness short of the
                                    ' centre.
                                    If oBar.DrawStartX > fWinNC And oBar.DrawStartX < fWinNC + WinWidth / 2 - barthick Then
                                        CurrI += 2
                                    ElseIf oBar.DrawStartX - barthick / 2 < fWinNC + WinWidth / 2 And oBar.DrawStartX + barthick / 2 > fWinNC + WinWidth / 2 Then
                                        bCloseToStile = True
                                    End If
                            End Select
                        Next

                        If bCloseToStile Then
                            CurrI += 2
                        Else
                            CurrI += 1
                        End If

                        'Some windows types do not allow a grille bar in the center - so increment the currI by 1 more
                        'to account for this. Note: this still leaves three win for the bayr12 and robert e type windows.
                        Select Case oGlass.Questions.Item("Pattern Configuration").CurrentAnswer.BackendName.ToString()
                            Case "Split Hub", "Closed Hub", "Solid Hub"
                                ' Hub configurations always end on an even count, so an odd
                                ' CurrI is raised by one and 5 becomes 6.
                                If Not CurrI Mod 2 = 0 Then
                                    CurrI += 1
                                End If
                        End Select
                        Select Case window.WindowType
                            Case WindowTypes.RobertE, WindowTypes.BayReD12
                                'This loop catches situations where there are 2 wide with an odd center bar
                                'situation. Since the center bar is on and non-dependent on the windyE 2 wides,
                                'a special check needs to be done to see if a center bar is needed. If a center
                                'bar is not needed,then a new pattern will be drawn instead of just having one
                                'bar in the center of the window.
                        End Select
                        bHalve = False
                    Else
                        'For non odd numbered window types
                        CurrI = lvl + 1
                    End If

                    'Check for 2 wide drawn
                    If oGlass.Questions.Item("Number Wide").Visible Then
                        ' The answer key is the lite count when counts refer to the window
                        ' opening, and one less otherwise. A missing or hidden answer fails
                        ' the check.
                        If oJoineryInfoRenaissance.WideHighReference = BasePatternLibrary.WideHighReference.Window_Openning Then
                            oAn = oGlass.Questions.Item("Number Wide").Answers.Item(CurrI.ToString)
                        Else
                            oAn = oGlass.Questions.Item("Number Wide").Answers.Item((CurrI - 1).ToString)
                        End If
                        If Not IsNothing(oAn) Then
                            If Not oAn.Visible Then
                                bValid = False
                            End If
                        Else
                            bValid = False
                        End If
                    End If

                    ' NumWideHigh is written even when the answer check above has just failed.
                    NumWideHigh = CurrI
                End If
            End If
        End If

        Return bValid
    End Function

    ''' <summary>
    ''' The override receives oDefaultGBList, filled from PrevGBList, rather than PrevGBList
    ''' itself. Its result is used only when it is not Nothing and not empty; otherwise
    ''' PrevGBList is returned. An empty list never reaches the override.
    ''' </summary>
    Private Function GetCustomPreviousBars(ByVal oGlass As Glass, ByVal PrevGBList As WeltaRia.GrilleBarList, ByVal JoineryI As BasePatternLibrary.JoineryInfo) As WeltaRia.GrilleBarList
        Dim oNewGBList As WeltaRia.GrilleBarList = Nothing
        Dim oCustomGBList, oDefaultGBList As New WeltaRia.GrilleBarList
        If PrevGBList.Count > 0 Then
            oDefaultGBList.AddRange(PrevGBList)
            'First check to see if there are any vertical bar locations for the 3 and 4 wide window types
            oCustomGBList = CustomizePreviousBars(oGlass, window, oDefaultGBList, JoineryI)

            'If there are previous bar locations then get those instead of the previous GrilleBar list
            If Not IsNothing(oCustomGBList) Then
                If oCustomGBList.Count > 0 Then
                    oNewGBList = oCustomGBList
                End If
            End If
        End If

        If IsNothing(oNewGBList) Then
            oNewGBList = PrevGBList
        End If

        Return oNewGBList
    End Function

    ''' <summary>
    ''' Returning Nothing or an empty list keeps the default positions.
    ''' </summary>
    Public Overridable Function CustomizePreviousBars(ByVal oGlass As Glass, ByVal window As AWindow, ByVal DefaultPrevGBs As WeltaRia.GrilleBarList, ByVal JoineryI As BasePatternLibrary.JoineryInfo) As WeltaRia.GrilleBarList
        'This should be overridden by each pattern that needs a customized set of bars
        Return Nothing
    End Function

    Private Function GetAdjustedAlignmentPreviousBars(ByVal oGlass As Glass, ByRef PrevGBList As WeltaRia.GrilleBarList, ByVal JoineryI As BasePatternLibrary.JoineryInfo) As WeltaRia.GrilleBarList
        Dim bValid As Boolean
        Dim arPrevBarlocs, arNewBarlocs As Single()
        Dim j As Int32
        Dim oGBs As WeltaRia.GrilleBarList
        Dim oGB As WeltaRia.GrilleBar
        Dim fDistance As Single

        If Not PrevGBList Is Nothing Then
            If PrevGBList.Count > 1 Then
                ReDim arPrevBarlocs(PrevGBList.Count - 1)
                ReDim arNewBarlocs(PrevGBList.Count - 1)
                For j = 0 To UBound(arPrevBarlocs)
                    arPrevBarlocs(j) = PrevGBList(j).DrawStartX
                Next

                'Sort the window's x values
                Array.Sort(arPrevBarlocs)

                ' Convert.ToInt32 rounds halves to even, so with two bars only j = 0 runs.
                ' With four bars j = 2 also runs and recomputes the inner pair to the same
                ' values. With an odd count the middle bar averages with itself and lands on
                ' the window centre.
                For j = 0 To Convert.ToInt32(UBound(arPrevBarlocs) / 2)
                    ' Each sorted bar j is paired with its mirror at UBound - j. The distance
                    ' of bar j from the window's left edge is averaged with its partner's
                    ' distance from the right edge, and both bars are placed at that average
                    ' from their own edge. Example: window StartX 0, Width 100, bars at 20 and
                    ' 70 give offsets 20 and 30, so the new bars are at 25 and 75.
                    arNewBarlocs(j) = window.StartX + (arPrevBarlocs(j) - window.StartX + (window.StartX + window.Width - arPrevBarlocs(UBound(arPrevBarlocs) - j))) / 2
                    arNewBarlocs(UBound(arNewBarlocs) - j) = window.StartX + window.Width - (arNewBarlocs(j) - window.StartX)
                Next
                ' The result holds new NormalBar objects with only their x values set.
                oGBs = New WeltaRia.GrilleBarList
                For j = 0 To UBound(arNewBarlocs)
                    oGB = New WeltaRia.GrilleBar(GrilleBarTypes.NormalBar)
                    oGB.DrawStartX = arNewBarlocs(j)
                    oGB.DrawEndX = arNewBarlocs(j)
                    oGBs.Add(oGB)
                Next
                Return oGBs
            End If
        End If
        Return PrevGBList
    End Function
    ''' <summary>
    ''' A bar counts as drawn only when each segment list in use has more than two segments. The
    ''' main list is always checked, the internal list when internal bars have thickness, and
    ''' the air space list when exterior bars are drawn with thickness.
    ''' </summary>
    Private Function ValidateGrilleBarHasBeenDrawn(ByVal oGB As WeltaRia.GrilleBar, ByRef JoineryI As JoineryInfoRenaissance, ByVal oSpacerGlass As Glass) As Boolean
        Dim oReturn As Boolean = True
        'This function is a fail safe to ensure that the barlines are actually drawn
        'pattern needs to be drawn if they are not.  Please note that there is a marginal
        'amount of extra calculations to determine if the bars are indeed drawn.
        If oGB.GrilleBarSegments.Count <= 2 Then
            oReturn = False
        ElseIf JoineryI.InternalGrilles.BarThickness > 0 AndAlso oGB.GrilleBarSegmentsInternal.Count <= 2 Then
            oReturn = False
        ElseIf JoineryI.ExteriorGrilles.DrawGrilleBars AndAlso JoineryI.ExteriorGrilles.BarThickness > 0 AndAlso oGB.GrilleBarSegmentsAirSpace.Count <= 2 Then
            oReturn = False
        End If
        Return oReturn
    End Function
    Private Sub RoundBarLocsFromGlass(ByRef BarLoc As Single(), ByVal oGlass As Glass, ByVal VertHoriz As String)
        Dim j As Integer
        Dim bardist As Single()
        Dim bartotal As Single
        Dim jointinfo As JoineryInfoRenaissance
        Dim roundBarTolerance As Single

        'This routine changes the location of grille bars so that they fall on a tolerance
        'barlocations  - Single array of calculated bar locations
        'oglass  - Glass to compare the bars to (if a match is found on the same vert-horiz, 
        'then round to this location
        'Vert- Horiz - this is needed because if a bar is vertical then use the glass' StartX and
        'Width properties for the barlocation
        jointinfo = GetJoineryTypeForPatternRenaissance(oGlass)
        roundBarTolerance = jointinfo.RoundBarLocationsTolerance
        ' A tolerance of zero or less falls back to 1/32, so the divisions by
        ' roundBarTolerance below never divide by zero.
        If roundBarTolerance <= 0 Then roundBarTolerance = (1 / 32)
        ' CInt rounds to the nearest whole number with ties to even, so snapping only happens
        ' for tolerances up to 0.5. Larger tolerances leave BarLoc as it came in.
        If CInt(roundBarTolerance) = 0 Then
            'Round the bar distances to whatever has been passed in the tolerance
            'first get all the distances
            ReDim bardist(UBound(BarLoc) + 1)
            ' There is one more gap than there are bars: glass start to the first bar, each
            ' pair of neighbouring bars, and the last bar to the glass end.
            For j = 0 To UBound(BarLoc)
                If j = 0 Then
                    ' Gaps are measured from the glass's StartX/StartY and Width/Height, not
                    ' from its DO values. Any VertHoriz text containing "H" selects the
                    ' vertical axis.
                    If InStr(VertHoriz, "H") > 0 Then
                        bardist(j) = BarLoc(j) - oGlass.StartY
                    Else
                        bardist(j) = BarLoc(j) - oGlass.StartX
                    End If
                Else
                    bardist(j) = BarLoc(j) - BarLoc(j - 1)
                End If
                If j = UBound(BarLoc) Then
                    If InStr(VertHoriz, "H") > 0 Then
                        bardist(j + 1) = (oGlass.StartY + oGlass.Height - BarLoc(j))
                    Else
                        bardist(j + 1) = (oGlass.StartX + oGlass.Width - BarLoc(j))
                    End If
                End If
            Next

            ' With fewer than two bars there is no inner gap, bartotal stays 0 and the
            ' positions come back unchanged.
            bartotal = 0
            ' Only the inner gaps are snapped to a multiple of the tolerance. What each one
            ' gains or loses is summed in bartotal and split equally between the two edge
            ' gaps, so the bars still span the glass. Example: tolerance 0.25, glass from 0 to
            ' 10, bars at 3.1 and 6.9. The gaps are 3.1, 3.8 and 3.1. The 3.8 becomes 3.75 and
            ' bartotal is 0.05, so each edge gap becomes 3.125 and the bars end at 3.125 and
            ' 6.875.
            For j = 1 To UBound(bardist) - 1
                bartotal += bardist(j) - CLng(bardist(j) / roundBarTolerance) * roundBarTolerance
                bardist(j) = CLng(bardist(j) / roundBarTolerance) * roundBarTolerance
            Next

            ' The edge gaps are not snapped themselves. Sharing the remainder evenly between
            ' them keeps the group of bars centred where it was.
            bardist(0) += bartotal / 2
            bardist(UBound(bardist)) += bartotal / 2


            ' Positions are rebuilt by adding gaps from the glass start edge. The last edge
            ' gap is never read back; it only balances the total.
            For j = 0 To UBound(BarLoc)
                If j = 0 Then
                    If InStr(VertHoriz, "H") > 0 Then
                        BarLoc(j) = oGlass.StartY + bardist(j)
                    Else
                        BarLoc(j) = oGlass.StartX + bardist(j)
                    End If
                Else
                    BarLoc(j) = BarLoc(j - 1) + bardist(j)
                End If
            Next
        End If
    End Sub
    Private Function GetLineRadiusConnection(ByRef LineSeg As LineSegment, ByRef RadiusSeg As RadiusSegment, Optional ByVal InDirectionOfLine As Boolean = False) As LineSegment
        'LineSeg - current line that is too close to quartered cirlce
        'RadiusSeg - current radiusSeg 
        'Function assumes that the lineSeg is too short for the radius circle and it extends it so that it lines up with
        'List of Radius Seg derrived from each new quartered circle (only the long side) 
        'Long sides: when both ends of the line are on the circumference
        Dim H, B, D, A As Double
        Dim PtFirst, PtSecond As WeltaRia.Point
        Dim Radius, Factor As Single
        Dim DAngle, LRsx, LRsy As Double
        Dim DoubleUp, DoubleUp1, EndXRel, EndYRel As Single

        'Translate the points around the circle's center
        DoubleUp1 = LineSeg.StartX - RadiusSeg.CenterX
        DoubleUp = LineSeg.StartY - RadiusSeg.CenterY
        EndXRel = LineSeg.EndX - RadiusSeg.CenterX
        EndYRel = LineSeg.EndY - RadiusSeg.CenterY
        H = EndXRel - DoubleUp1
        D = EndYRel - DoubleUp
        B = Sqrt(H ^ 2 + D ^ 2)
        A = DoubleUp1 * EndYRel - EndXRel * DoubleUp
        Radius = RadiusSeg.Radius
        ' Factor is the sign of D, with zero counted as positive, so a horizontal line still
        ' yields two distinct crossings.
        If D < 0 Then
            Factor = -1
        Else
            Factor = 1
        End If

        PtFirst = New WeltaRia.Point()
        'Find the Second point
        PtSecond = New WeltaRia.Point()
        ' DAngle is the discriminant. Below zero the line misses the circle and LineSeg is
        ' left as it was; zero gives one touching point; above zero gives two crossings.
        DAngle = Radius ^ 2 * B ^ 2 - A ^ 2
        'If DAngle is very close to zero, adjust to zero in order to zero in on the colinear condition.
        'More than one point on the circumferance.
        If DAngle < 0 And DAngle > -0.75 Then
            DAngle = 0
        End If
        '-------
        If Abs(H) <= 0.001 Then
            If Abs(LineSeg.StartX - (RadiusSeg.CenterX + RadiusSeg.Radius)) < 0.001 Or Abs(LineSeg.StartX - (RadiusSeg.CenterX - RadiusSeg.Radius)) < 0.001 Then
                DAngle = 0
            Else
                If LineSeg.StartX < RadiusSeg.CenterX + RadiusSeg.Radius And LineSeg.StartX > RadiusSeg.CenterX - RadiusSeg.Radius Then
                    DAngle = 1
                End If
            End If
        End If
        '-------------------- 

        If DAngle < 0 Then
            'No solutions
        ElseIf DAngle = 0 Then
            ' solution
            PtFirst.X = (A * D + Factor * H * Sqrt(DAngle)) / B ^ 2
            PtFirst.Y = (-A * H + Abs(D) * Sqrt(DAngle)) / B ^ 2
            'Set the end points of the unchanged Radius Segs
            LineSeg.EndX = PtFirst.X + RadiusSeg.CenterX
            LineSeg.EndY = PtFirst.Y + RadiusSeg.CenterY
        Else
            ' two solutions
            PtFirst.X = (A * D + Factor * H * Sqrt(Radius ^ 2 * B ^ 2 - A ^ 2)) / B ^ 2
            PtSecond.X = (A * D - Factor * H * Sqrt(Radius ^ 2 * B ^ 2 - A ^ 2)) / B ^ 2
            PtFirst.Y = (-A * H + Abs(D) * Sqrt(Radius ^ 2 * B ^ 2 - A ^ 2)) / B ^ 2
            PtSecond.Y = (-A * H - Abs(D) * Sqrt(Radius ^ 2 * B ^ 2 - A ^ 2)) / B ^ 2
            'Find the best line to choose so that the line extends in the direction that it needs
            'in order for the case to be managed.

            'Distance to LineR1 end point
            Dim D0, D1 As Double
            Dim dFirstLineDirctionAngle As Double = SharedLibrary.DrawingHelpers.GetAngle(LineSeg)
            ' Without InDirectionOfLine, the pick is the crossing nearer the arc point at
            ' angle StartAngle + EndAngle, taken relative to the centre like the crossings.
            ' With it, the pick is the crossing nearer the line's present end point.
            If InDirectionOfLine = False Then
                'Find the point that's the closest to the ends points of the line (not at the center of the circle) 
                LRsx = RadiusSeg.Radius * Cos(RadiusSeg.StartAngle + RadiusSeg.EndAngle)
                LRsy = RadiusSeg.Radius * Sin(RadiusSeg.StartAngle + RadiusSeg.EndAngle)
                D0 = Sqrt((LRsx - PtFirst.X) ^ 2 + (LRsy - PtFirst.Y) ^ 2)
                D1 = Sqrt((LRsx - PtSecond.X) ^ 2 + (LRsy - PtSecond.Y) ^ 2)
            Else
                D0 = ((RadiusSeg.CenterX + PtFirst.X) - LineSeg.EndX) ^ 2
                D0 += ((RadiusSeg.CenterY + PtFirst.Y) - LineSeg.EndY) ^ 2
                D0 = Sqrt(D0)

                D1 = ((RadiusSeg.CenterX + PtSecond.X) - LineSeg.EndX) ^ 2
                D1 += ((RadiusSeg.CenterY + PtSecond.Y) - LineSeg.EndY) ^ 2
                D1 = Sqrt(D1)
            End If

            'If Radius D0 is greater than D1 then pick angle
            If D0 > D1 Then
                LineSeg.EndX = PtSecond.X + RadiusSeg.CenterX
                LineSeg.EndY = PtSecond.Y + RadiusSeg.CenterY
            Else
                LineSeg.EndX = PtFirst.X + RadiusSeg.CenterX
                LineSeg.EndY = PtFirst.Y + RadiusSeg.CenterY
            End If
        End If
        ' The result is carried only by the ByRef LineSeg; the return value is always Nothing.
        Return Nothing
    End Function

#End Region

End Class
