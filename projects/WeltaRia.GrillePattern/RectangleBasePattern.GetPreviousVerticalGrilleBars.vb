' Finds the X positions of vertical grille bars that the pane passed in should line up with,
' checks bar spacing, turns selected connection points into bars, and sizes bars for checkrails.
' GetPreviousVerticalGrilleBars walks grilleEngine.Steps in order until it reaches the pane. It
' collects near-vertical bars found in earlier panes and adds zero-length marker bars at gaps
' between panes and between neighbouring windows. The list can then be realigned symmetrically,
' and is always passed through the overridable CustomizePreviousBars hook. The methods share the
' class's grilleEngine, window, glass, SelectedConnectionPoints and Grilleapp.BarThickness.
' PopulateBarThicknesses relies on TotalBarWidths to return the summed width.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Public MustInherit Class RectangleBasePattern
    Inherits PatternLibrary

    'GetPreviousVerticalGrilleBars
    Public Overridable Function GetPreviousVerticalGrilleBars(ByVal oGlass As Glass) As GrilleBarList

        Dim oStep As [Step]
        Dim oWindow As AWindow
        Dim oCurrentWindow As AWindow
        Dim oGrillebar As GrilleBar
        Dim oPrevGrillebar As GrilleBar

        Dim orGridLines As GrilleBarList

        Dim oGB As Grillebar
        Dim oGlasT As Glass

        Dim oGlase As Glass

        Dim bExists As Boolean

        Dim dLeftMullThickness As Single
        Dim oLeftMull As Mull
        Dim dMullCenter As Single
        Dim sngXValue As Single
        Dim BarThickness As Single

        Dim VerticalBarIndex As Integer
        Dim PrevGBBarIndex As Integer

        Dim oLeftGlass As Glass
        Dim oRightGlass As Glass
        Dim oPaneGlass As Glass

        Dim bValidSpace As Boolean
        Dim iGlassCount As Integer
        Dim dMidpoint As Single
        Dim bGrillBarExists As Boolean

        Dim oJoineryI As JoineryInfoRectangle
        GetPreviousVerticalGrilleBars = New GrilleBarList
        orGridLines = New GrilleBarList

        oGlasT = New Glass
        oGlase = New Glass
        oLeftGlass = New Glass
        oRightGlass = New Glass

        ' The joinery settings are read before the engine check, so they are available to the
        ' final GetCustomPreviousBars call even when grilleEngine is Nothing.
        oJoineryI = GetJoineryTypeForPatternRectangle(oGlass)
        If grilleEngine IsNot Nothing Then

            BarThickness = Grilleapp.BarThickness
            If grilleEngine.WindowSets IsNot Nothing AndAlso grilleEngine.WindowSets.Count > 0 Then bExists = grilleEngine.WindowSets(0).CustomMulling
            ' Steps are visited in order, and only panes that come before the target pane
            ' contribute bars, so the result depends on step order.
            For Each oStep In grilleEngine.Steps
                oCurrentWindow = oStep.window
                If oCurrentWindow.Grillepattern IsNot Nothing Then
                    For Each oGlasT In oCurrentWindow.glass
                        ' Reaching the target pane stops the pane walk; the check after this loop
                        ' then ends the step walk too.
                        If oGlasT Is oGlass Then Exit For

                        dMullCenter = oCurrentWindow.StartX
                        dLeftMullThickness = dMullCenter + oCurrentWindow.Width

                        ' Every bar of the window's pattern is tested against each pane, so a bar
                        ' is credited to whichever earlier pane holds its midpoint.
                        For Each oGrillebar In oCurrentWindow.Grillepattern.GrilleBars
                            If oGrillebar.GrilleBarType <> GrilleBarTypes.Custom_Bar Then
                                bGrillBarExists = True

                                ' sngXValue holds the bar's X midpoint here and is reused for the
                                ' Y midpoint below. Example: a bar from (10,0) to (10,40) has
                                ' midpoint (10,20), which lies inside a pane whose opening spans X
                                ' 0..30 and Y 0..50.
                                sngXValue = oGrillebar.DrawStartX + (oGrillebar.DrawEndX - oGrillebar.DrawStartX) / 2
                                If ((sngXValue > oGlasT.DOStartX) And (sngXValue < (oGlasT.DOStartX + oGlasT.DOWidth))) = False Then
                                    bGrillBarExists = False
                                Else
                                    sngXValue = oGrillebar.DrawStartY + (oGrillebar.DrawEndY - oGrillebar.DrawStartY) / 2
                                    If ((sngXValue > oGlasT.DOStartY) And (sngXValue < (oGlasT.DOStartY + oGlasT.DOHeight))) = False Then
                                        bGrillBarExists = False
                                    End If
                                End If
                                If bGrillBarExists Then
                                    ' A bar counts as vertical when its end X is within three
                                    ' quarters of a bar thickness of its start X. Its start X must
                                    ' also lie strictly inside the target pane's daylight opening.
                                    If ((oGrillebar.DrawStartX + ((BarThickness * 3) / 4) > oGrillebar.DrawEndX) And
                                       (oGrillebar.DrawStartX - ((BarThickness * 3) / 4) < oGrillebar.DrawEndX)) AndAlso
                                       ((oGlass.DOStartX < oGrillebar.DrawStartX) And (oGlass.DOStartX + oGlass.DOWidth) > oGrillebar.DrawStartX) Then
                                        bExists = False
                                        ' Duplicates are judged with a tolerance of 0.75 ×
                                        ' BarThickness. With a thickness of 1, a bar at 10.5 is
                                        ' treated as the same line as one already kept at 10.0 and
                                        ' is dropped.
                                        For Each oGB In orGridLines
                                            If ((oGB.DrawStartX + ((BarThickness * 3) / 4) > oGrillebar.DrawStartX) And
                                                (oGB.DrawStartX - ((BarThickness * 3) / 4) < oGrillebar.DrawStartX)) Then
                                                bExists = True
                                                Exit For
                                            End If
                                        Next oGB
                                        If bExists = False Then
                                            orGridLines.Add(oGrillebar)
                                        End If
                                    End If
                                End If
                            End If
                        Next oGrillebar
                    Next oGlasT
                End If
                ' oGlasT still points to the target pane only if the inner loop stopped on it. In
                ' that case the gap search below is skipped for the target's own window.
                If oGlasT Is oGlass Then Exit For
                ' Gap markers are added only for multi-pane windows, and only once at least one
                ' real bar has been collected.
                If orGridLines.Count > 0 AndAlso oCurrentWindow.glass.Count > 1 Then

                    For VerticalBarIndex = 0 To oCurrentWindow.glass.Count - 1

                        bValidSpace = False

                        ' Each unordered pair of panes is examined once, because the inner index
                        ' starts one past the outer index.
                        For PrevGBBarIndex = VerticalBarIndex + 1 To oCurrentWindow.glass.Count - 1
                            bValidSpace = False
                            ' The pair is ordered left to right only when the panes are separated
                            ' horizontally. Overlapping panes set bValidSpace, which skips the
                            ' pair.
                            If (oCurrentWindow.glass.Item(VerticalBarIndex).DOStartX + oCurrentWindow.glass.Item(VerticalBarIndex).DOWidth) < oCurrentWindow.glass.Item(PrevGBBarIndex).DOStartX Then
                                oLeftGlass = oCurrentWindow.glass.Item(VerticalBarIndex)
                                oRightGlass = oCurrentWindow.glass.Item(PrevGBBarIndex)
                            ElseIf (oCurrentWindow.glass.Item(PrevGBBarIndex).DOStartX + oCurrentWindow.glass.Item(PrevGBBarIndex).DOWidth) < oCurrentWindow.glass.Item(VerticalBarIndex).DOStartX Then
                                oLeftGlass = oCurrentWindow.glass.Item(PrevGBBarIndex)
                                oRightGlass = oCurrentWindow.glass.Item(VerticalBarIndex)
                            Else
                                bValidSpace = True
                            End If

                            If Not (bValidSpace) Then
                                ' This scans the class's own glass collection, not the window's
                                ' panes. The pair is skipped if any of those panes sits entirely
                                ' between left and right, so only adjacent gaps get a marker.
                                For iGlassCount = 0 To glass.Count - 1
                                    If ((oLeftGlass.DOStartX + oLeftGlass.DOWidth) < glass(iGlassCount).DOStartX) And _
                                      ((glass(iGlassCount).DOStartX + glass(iGlassCount).DOWidth) < oRightGlass.DOStartX) Then
                                        bValidSpace = True
                                    End If
                                Next iGlassCount
                            End If

                            If Not (bValidSpace) Then
                                ' The marker goes at the centre of the gap. Example: the left pane
                                ' ends at 30 and the right pane starts at 32, giving 30 + (32 −
                                ' 30)/2 = 31.
                                dMidpoint = oLeftGlass.DOStartX + oLeftGlass.DOWidth + ((oRightGlass.DOStartX - (oLeftGlass.DOStartX + oLeftGlass.DOWidth)) / 2)
                                For Each oPaneGlass In oCurrentWindow.glass
                                    ' A gap whose midpoint falls inside some pane of the window is
                                    ' not a real opening, so no marker is made for it.
                                    If dMidpoint >= oPaneGlass.DOStartX And dMidpoint < (oPaneGlass.DOStartX + oPaneGlass.DOWidth) Then
                                        bValidSpace = True
                                    End If
                                Next oPaneGlass
                                If bValidSpace = False Then
                                    ' Only gaps whose midpoint lies strictly inside the target
                                    ' pane's opening matter. Those are checked against collected
                                    ' bars with the same 0.75-thickness tolerance.
                                    If dMidpoint > oGlass.DOStartX And dMidpoint < oGlass.DOStartX + oGlass.DOWidth Then
                                        bExists = False
                                        For Each oGB In orGridLines
                                            If ((oGB.DrawStartX + ((BarThickness * 3) / 4) > dMidpoint) And
                                                (oGB.DrawStartX - ((BarThickness * 3) / 4) < dMidpoint)) Then
                                                bExists = True
                                                Exit For
                                            End If
                                        Next oGB
                                        If bExists = False Then
                                            ' Synthetic markers carry only X values and type None.
                                            ' They have no Y extent, so later code should use them
                                            ' as positions only.
                                            oGrillebar = New GrilleBar
                                            oGrillebar.DrawStartX = dMidpoint
                                            oGrillebar.DrawEndX = dMidpoint
                                            oGrillebar.GrilleBarType = GrilleBarTypes.None
                                            orGridLines.Add(oGrillebar)
                                        End If
                                    End If
                                End If
                            End If
                        Next PrevGBBarIndex
                    Next VerticalBarIndex
                End If
            Next oStep

            ' Bars are copied into the function result so that the window-gap markers below are
            ' deduplicated against the full list.
            For Each oPrevGrillebar In orGridLines
                GetPreviousVerticalGrilleBars.Add(oPrevGrillebar)
            Next oPrevGrillebar
            ' iGlassCount is reused here as the index of the window that follows oCurrentWindow in
            ' grilleEngine.Windows.
            iGlassCount = 1
            If GetPreviousVerticalGrilleBars.Count > 0 Then
                For Each oCurrentWindow In grilleEngine.Windows
                    ' The last window has no successor, so it is skipped.
                    If iGlassCount <= (grilleEngine.Windows.Count - 1) Then

                        oWindow = grilleEngine.Windows.Item(iGlassCount)
                        bValidSpace = False
                        ' bValidSpace records whether the two windows share a mull, meaning one of
                        ' the current window's right mulls is also a left mull of the next window.
                        For Each oLeftMull In oCurrentWindow.RightMulls
                            bValidSpace = oWindow.LeftMulls.Contains(oLeftMull)
                            If bValidSpace = True Then Exit For
                        Next oLeftMull

                        ' Windows in adjacent grid columns, judged by their first grid position,
                        ' get a marker at the centre of the space between them. Example: StartX 0
                        ' and Width 30 followed by StartX 31 gives 30 + (31 − 0 − 30)/2 = 30.5.
                        If oCurrentWindow.GridPositions(0).Column + 1 = oWindow.GridPositions(0).Column Then
                            dMidpoint = oCurrentWindow.StartX + oCurrentWindow.Width + ((oWindow.StartX - oCurrentWindow.StartX - oCurrentWindow.Width) / 2)
                            If (oGlass.DOStartX < dMidpoint) And (oGlass.DOStartX + oGlass.DOWidth > dMidpoint) Then
                                bExists = False
                                For Each oGB In GetPreviousVerticalGrilleBars
                                    If ((oGB.DrawStartX + ((BarThickness * 3) / 4)) > dMidpoint AndAlso _
                                                                    (oGB.DrawStartX - ((BarThickness * 3) / 4)) < dMidpoint) Then
                                        bExists = True
                                        Exit For
                                    End If
                                Next oGB
                                Dim oGrid As GrilleBar
                                If bExists = False Then
                                    oGrid = New GrilleBar
                                    oGrid.DrawStartX = dMidpoint
                                    oGrid.DrawEndX = dMidpoint
                                    oGrid.GrilleBarType = GrilleBarTypes.None
                                    oGrillebar = oGrid
                                    GetPreviousVerticalGrilleBars.Add(oGrillebar)
                                End If
                            End If
                        End If
                        ' Windows that share a mull and do not overlap get the same midpoint. If
                        ' the column test already added it, the tolerance check prevents a second
                        ' copy.
                        If bValidSpace = True AndAlso oWindow.StartX >= (oCurrentWindow.StartX + oCurrentWindow.Width) Then
                            dMidpoint = oCurrentWindow.StartX + oCurrentWindow.Width + ((oWindow.StartX - oCurrentWindow.StartX - oCurrentWindow.Width) / 2)
                            If (oGlass.DOStartX < dMidpoint) AndAlso (oGlass.DOStartX + oGlass.DOWidth > dMidpoint) Then
                                bExists = False
                                For Each oGB In GetPreviousVerticalGrilleBars
                                    If ((oGB.DrawStartX + ((BarThickness * 3) / 4)) > dMidpoint AndAlso _
                                                                    (oGB.DrawStartX - ((BarThickness * 3) / 4)) < dMidpoint) Then
                                        bExists = True
                                        Exit For
                                    End If
                                Next oGB
                                If bExists = False Then
                                    oGrillebar = New GrilleBar
                                    oGrillebar.DrawStartX = dMidpoint
                                    oGrillebar.DrawEndX = dMidpoint
                                    oGrillebar.GrilleBarType = GrilleBarTypes.None
                                    GetPreviousVerticalGrilleBars.Add(oGrillebar)
                                End If
                            End If
                        End If
                        iGlassCount = iGlassCount + 1
                    End If
                Next oCurrentWindow
            End If

            'Adding a special case for adjustment of grillebars.
            If oJoineryI.VerticalAlignment = VerticalAlignmentOptions.Adjusted_Alignment_For_Non_Symmetrical_Alignment Then
                ' Symmetric realignment applies only with this vertical alignment option. It
                ' replaces all collected X values.
                GetPreviousVerticalGrilleBars = GetAdjustedAlignmentPreviousBars(oGlass, GetPreviousVerticalGrilleBars, oJoineryI)
            End If
        End If

        ' The customization hook runs on every path, including when no engine exists and the list
        ' is empty.
        GetPreviousVerticalGrilleBars = GetCustomPreviousBars(oGlass, GetPreviousVerticalGrilleBars, oJoineryI)

    End Function


    'ValidatePreviousGrilleBars
    Public Overridable Function ValidatePreviousGrilleBars(ByVal oGlass As Glass, ByVal oGBs As GrilleBarList) As Boolean
        ' The result stays False for an empty list, because bFlag is only set to True once bars
        ' exist.
        Dim DOHeight As Single
        Dim DOStartY As Single
        Dim DOWidth As Single
        Dim DOStartX As Single
        Dim BarThickness As Single
        Dim bFlag As Boolean
        Dim i As Integer
        Dim minDOfirstDistUI As Single
        Dim minDOBarDistancesUI As Single

        Dim BarIndex As Integer
        Dim oA As Answer
        Dim oJoineryI As JoineryInfoRectangle
        Dim oGrillebar As Grillebar
        Dim oGB As Grillebar

        Dim YCoord As Single
        Dim XCoord As Single

        'Initialzie the values to what the user chooses in the UI
        oA = New Answer
        oJoineryI = GetJoineryTypeForPatternRectangle(oGlass)
        If oGBs.Count > 0 Then

            ' With CheckNoMinDistance both minimums stay 0. The strict less-than spacing tests
            ' then never fail, though the dome edge test can still fail for a bar within half a
            ' bar thickness of an edge.
            Select Case oJoineryI.BringThroughValidation
                Case BringThroughValidationOptions.CheckNoMinDistance

                Case Else
                    minDOBarDistancesUI = oJoineryI.MinDLODistance
                    minDOfirstDistUI = oJoineryI.MinDLODistance_First
            End Select

            BarThickness = Grilleapp.BarThickness
            bFlag = True

            ' The orientation of the whole list is taken from its first bar alone.
            If oGBs(0).GrilleBarType = GrilleBarTypes.Horizontal Then
                ' The daylight-opening height and start used by the edge test come from
                ' GetDOHeight for the current window.
                GetDOHeight(oGlass, window, DOHeight, DOStartY, oJoineryI)
                For Each oGrillebar In oGBs
                    YCoord = oGrillebar.DrawStartY

                    ' Edge distances are checked only for domeBottom windows, using rounding to
                    ' five places. Example: start 0, height 40, thickness 1 and a minimum of 5
                    ' reject a bar at Y 4, since 4 − 0 − 0.5 = 3.5.
                    If (window.WindowType = WindowTypes.domeBottom) Then
                        'For radial windows
                        If ((YCoord - DOStartY - BarThickness * 1 / 2 < minDOfirstDistUI) Or (Round(DOHeight + DOStartY - YCoord - BarThickness * 1 / 2, 5) < Round(minDOfirstDistUI, 5))) Then
                            bFlag = False
                        End If
                    End If

                    ' Every pair of bars is compared by reference, so a bar is never measured
                    ' against itself. Two distinct bars at the same Y fail whenever the minimum is
                    ' above 0.
                    For Each oGB In oGBs
                        If oGB IsNot oGrillebar Then
                            If Abs(YCoord - oGB.DrawStartY) < minDOBarDistancesUI Then
                                bFlag = False
                                Exit For
                            End If
                        End If
                    Next oGB

                    ' Validation stops at the first failing bar.
                    If Not (bFlag) Then Exit For
                Next oGrillebar
            Else
                ' Vertical bars are checked only for spacing between each other; no edge distance
                ' is tested in this branch.
                GetDOWidth(oGlass, window, DOWidth, DOStartX, oJoineryI)
                For Each oGrillebar In oGBs

                    XCoord = oGrillebar.DrawStartX

                    For Each oGB In oGBs
                        If oGB IsNot oGrillebar Then
                            If Abs(XCoord - oGB.DrawStartX) < minDOBarDistancesUI Then
                                bFlag = False
                                Exit For
                            End If
                        End If
                    Next oGB

                    If Not (bFlag) Then Exit For
                Next oGrillebar
                If bFlag Then
                    BarIndex = oGBs.Count
                    i = BarIndex + 1
                End If
            End If
        End If

        ValidatePreviousGrilleBars = bFlag

    End Function



    'GetPreviousPoints
    Public Overridable Function GetPreviousPoints(ByVal oGlass As Glass) As GrilleBarList
        Dim oGB As GrilleBar
        Dim oPoint As Point

        GetPreviousPoints = New GrilleBarList
        ' Each non-null point strictly inside the target pane's opening becomes a zero-length
        ' vertical marker at its X. Order is kept and duplicates are not removed.
        For Each oPoint In SelectedConnectionPoints
            If Not (oPoint Is Nothing) Then
                If (oPoint.X > oGlass.DOStartX) And (oPoint.X < (oGlass.DOStartX + oGlass.DOWidth)) Then
                    oGB = New GrilleBar
                    oGB.DrawStartX = oPoint.X
                    oGB.DrawEndX = oPoint.X
                    oGB.GrilleBarType = GrilleBarTypes.None
                    GetPreviousPoints.Add(oGB)
                End If
            End If
        Next oPoint

    End Function

    ''' <summary>
    ''' Runs the CustomizePreviousBars hook on a new list holding the same bars, so the hook can add
    ''' or remove entries without changing PrevGBList itself.
    ''' </summary>
    Private Function GetCustomPreviousBars(ByVal oGlass As Glass, ByVal PrevGBList As GrilleBarList, ByVal JoineryI As JoineryInfo) As GrilleBarList

        Dim NewPrevGBs As GrilleBarList
        Dim PassedGBList As GrilleBarList

        ' Nothing is used as "no customization" and makes the method return the incoming list.
        GetCustomPreviousBars = Nothing

        PassedGBList = New GrilleBarList

        ' An empty list never reaches the hook.
        If (PrevGBList.Count > 0) Then

            PassedGBList.AddRange(PrevGBList)

            NewPrevGBs = CustomizePreviousBars(oGlass, window, PassedGBList, JoineryI)

            If Not (IsNothing(NewPrevGBs)) Then
                GetCustomPreviousBars = NewPrevGBs

            End If
        End If

        If IsNothing(GetCustomPreviousBars) Then
            Return PrevGBList
        Else
            Return GetCustomPreviousBars
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing, which keeps the default bars; derived patterns can override it to supply a
    ''' replacement list for the window.
    ''' </summary>
    Public Overridable Function CustomizePreviousBars(ByVal oGlass As Glass, ByVal CurrentWindow As AWindow, ByVal DefaultPreviousGrilleBars As GrilleBarList, ByVal JoineryI As JoineryInfo) As GrilleBarList
        Return Nothing
    End Function

    ''' <summary>
    ''' Repositions bars symmetrically about the centre of the current window. Only the X values are
    ''' kept; every rebuilt bar has type None.
    ''' </summary>
    Private Function GetAdjustedAlignmentPreviousBars(ByVal oGlass As Glass, ByRef PrevGBList As GrilleBarList, ByVal JoineryI As JoineryInfo) As GrilleBarList

        Dim oGB As GrilleBar
        Dim AllGB() As Single
        Dim AdjustedGBArray() As Single
        Dim i As Integer

        ' At least two bars are needed; otherwise the same list is returned.
        If Not (PrevGBList Is Nothing) AndAlso PrevGBList.Count > 1 Then
            ReDim AllGB(PrevGBList.Count - 1)
            ReDim AdjustedGBArray(PrevGBList.Count - 1)

            For i = 0 To UBound(AllGB)
                AllGB(i) = PrevGBList.Item(i).DrawStartX
            Next

            ' Sorting pairs the k-th bar from the left with the k-th bar from the right.
            Array.Sort(AllGB)

            ' Each pair is moved to the average of its distance from the left edge and its
            ' mirror's distance from the right edge, then mirrored. Example: a window spanning
            ' 0..100 with bars at 20 and 70 gives (20 + 30)/2 = 25, so the bars become 25 and 75.
            ' A middle bar in an odd count lands on the window centre.
            For i = 0 To UBound(AllGB) / 2
                AdjustedGBArray(i) = window.StartX + ((AllGB(i)) - window.StartX + ((window.StartX + window.Width) - (AllGB(UBound(AllGB) - i)))) / 2
                AdjustedGBArray(UBound(AdjustedGBArray) - i) = window.StartX + window.Width - ((AdjustedGBArray(i)) - window.StartX)
            Next

            GetAdjustedAlignmentPreviousBars = New GrilleBarList
            For i = 0 To UBound(AdjustedGBArray)
                oGB = New GrilleBar(GrilleBarTypes.None)
                oGB.DrawStartX = AdjustedGBArray(i)
                oGB.DrawEndX = AdjustedGBArray(i)
                GetAdjustedAlignmentPreviousBars.Add(oGB)
            Next
        Else
            GetAdjustedAlignmentPreviousBars = PrevGBList
        End If

    End Function

    ''' <summary>
    ''' Returns one thickness per bar, starting from the default. Checkrail bars chosen by the
    ''' user's answers get the checkrail thickness, and the summed width is passed back through
    ''' TotalBarThickness.
    ''' </summary>
    Private Function PopulateBarThicknesses(ByVal oglass As Glass, ByRef CurrentJoinery As JoineryInfoRectangle, ByVal Orientation As String, ByVal CountToPopulate As Integer, ByVal defaultBarThickness As Single, ByRef TotalBarThickness As Single) As Single()
        'This function is to populate the bars with thicknesses based on the type of checkrail setup selected by the user.
        Dim aBarThickness() As Single = Nothing
        Dim i As Integer = 0   'Incrementer for looping. Represent index of bar from left to
        Dim oQuestion As Question = Nothing

        TotalBarThickness = 0
        ' ReDim takes an upper bound, so the array has CountToPopulate + 1 entries. A negative
        ' count is clamped, leaving at least one entry.
        If CountToPopulate < 0 Then CountToPopulate = 0
        ReDim aBarThickness(CountToPopulate)

        For i = 0 To UBound(aBarThickness)
            aBarThickness(i) = defaultBarThickness
        Next

        'Check and set BarThicknesses if Checkrail is selected.
        If CurrentJoinery.HasCheckrail AndAlso CurrentJoinery.CheckrailThickness > 0 Then

            Select Case CurrentJoinery.CheckrailSetup
                Case RectangleBasePattern.CheckRailSetups.SelectperBar
                    'In this case checkrail thickness should be defined based on the User 
                    'Answer to the question if a bar is a checkrail bar.                 
                    For i = 0 To UBound(aBarThickness)
                        'Check with the user if the grillebar is Checkrail or not.  
                        '(If the deafult checkrail orientation is Veritical then ask the question based on Vertical Grillebars,
                        'if the orientation is Horizontal then ask the question based on the horizontal grillebars)
                        oQuestion = oglass.Questions(Orientation & " Applied " & i + 1)
                        ' A missing question leaves that bar at the default thickness; only a
                        ' "Yes" answer makes it a checkrail bar.
                        If (Not oQuestion Is Nothing) AndAlso oQuestion.CurrentAnswer.BackendName = "Yes" Then
                            aBarThickness(i) = CurrentJoinery.CheckrailThickness
                        End If
                    Next

                Case Else
                    'In this case checkrail thickness should be defined based on the checkrail bar number.
                    'Check the user answer for the Orientation
                    oQuestion = oglass.Questions("Checkrail Orientation")
                    ' The bar number is applied only when the chosen checkrail orientation matches
                    ' the orientation being populated.
                    If Not (oQuestion Is Nothing) AndAlso oQuestion.CurrentAnswerBackendName = Orientation Then
                        'Now check for the bar number
                        oQuestion = oglass.Questions("Checkrail Bar Number")
                        For i = 0 To UBound(aBarThickness)
                            ' The bar number question is 1-based. Only the first matching bar gets
                            ' the checkrail thickness.
                            If Not (oQuestion Is Nothing) AndAlso oQuestion.CurrentFloatValue = i + 1 Then
                                'Populate the thickness to this bar
                                aBarThickness(i) = CurrentJoinery.CheckrailThickness
                                Exit For
                            End If
                        Next
                    End If

            End Select
        End If

        ' Passing False means the sum uses the real thicknesses, not the division-calculation
        ' substitute.
        TotalBarThickness = TotalBarWidths(aBarThickness, False, CurrentJoinery)

        Return aBarThickness

    End Function

    ''' <summary>
    ''' Sums an array of bar thicknesses and returns 0 for Nothing.
    ''' </summary>
    Private Function TotalBarWidths(ByVal aBarT() As Single, ByVal ForDivisionCalculations As Boolean, ByRef JoineryI As JoineryInfoRectangle) As Single
        Dim i As Integer
        Dim sngBarThickness As Single

        'This function is to calculate the total width of the bars in an array.                  
        TotalBarWidths = 0
        If Not (aBarT Is Nothing) Then
            For i = 0 To UBound(aBarT)
                sngBarThickness = aBarT(i)
                ' For division calculations, a bar equal to the checkrail thickness counts with
                ' the division thickness instead, if that value is positive and different.
                ' Example: bars 1, 1 and 2 with a checkrail of 2 and a division value of 1.5 total
                ' 3.5 rather than 4.
                If ForDivisionCalculations AndAlso JoineryI.CheckRailThickness_ForDivision > 0 AndAlso _
                    JoineryI.CheckRailThickness_ForDivision <> JoineryI.CheckrailThickness AndAlso _
                    JoineryI.CheckrailThickness = sngBarThickness Then

                    sngBarThickness = JoineryI.CheckRailThickness_ForDivision

                End If

                TotalBarWidths = TotalBarWidths + sngBarThickness
            Next
        End If

    End Function

End Class
