' Builds the list of vertical column breaks ("previous bars") that a sunburst or chevron glass
' pane must line up with, checks that such a list can be matched to the pane's question answers,
' and sets company limits. GetPreviousVerticalGrilleBars gathers breaks from three sources:
' near-vertical bars of panes that come before the target pane, midpoints of gaps between
' separated panes in a window, and midpoints of gaps between windows. The list is then trimmed and
' extended around a Small Open Hub, mirrored when adjusted alignment is chosen, and finally passed
' to the overridable CustomizePreviousBars hook through GetCustomPreviousBars.
' ValidatePreviousGrilleBars takes such a list, rejects bars that sit too close together, and
' turns the bar count into "Number Wide" and "Number Of Radius Bars" answers that must exist and
' be visible.
Imports System.Drawing.Drawing2D
Imports System.Data.SqlClient

Imports TormeVex
Imports TormeVex.CommonGlobals
Imports TormeVex.WindowsGlobals
Imports TormeVex.WindowsGlobals.GraphicsTools
Imports TormeVex.WindowsGlobals.w_GraphicsTools

Imports ZALDETIA.WindowControlLibrary

Imports WeltaRia
Imports WeltaRia.ParadigmPlusGlobals
Imports WeltaRia.BasePatternLibrary


Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary

#Region "Previous Bars"

    ''' <summary>
    ''' Every break is stored as a GrilleBar whose DrawStartX holds the position. Candidates closer
    ''' than Grilleapp.BarThickness to a bar already in the list are dropped, so the first source to
    ''' reach a position wins. Without a grilleEngine the method skips all gathering and hands an
    ''' empty list to the custom hook.
    ''' </summary>
    Public Overridable Function GetPreviousVerticalGrilleBars(ByVal oGlass As Glass, ByRef Joineryi As JoineryInfoSunburst) As GrilleBarList
        Dim arColumnBreaks As GrilleBarList = New GrilleBarList
        Dim NewGrilleBar As GrilleBar
        Dim eWindow As Window
        Dim eGlass As Glass = Nothing
        Dim xGlass As Glass = Nothing
        Dim xjGlass As Glass = Nothing
        Dim GlassStartX As Single
        Dim xj As Integer
        Dim xm As Single
        Dim xGB As GrilleBar
        Dim xLoc As Single
        Dim bWithinArx As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim bSkip As Boolean

        If Not (Me.grilleEngine Is Nothing) Then
            Dim BarExistsAlready As Boolean
            ' Windows are walked in engine order, and so are the panes inside each window. The
            ' walk stops at the target pane, so only panes reached before it contribute bars.
            For Each ewindow In Me.grilleEngine.Windows
                If Not (ewindow.Grillepattern Is Nothing) Then
                    For Each eGlass In ewindow.glass
                        If oGlass Is eGlass Then Exit For

                        GlassStartX = ewindow.StartX
                        xm = GlassStartX + ewindow.Width

                        For Each xGB In ewindow.Grillepattern.GrilleBars
                            bWithinArx = True
                            ' A bar counts only if its midpoint lies strictly inside the current
                            ' pane's DO rectangle. For example, a bar from X 10 to X 10 has
                            ' midpoint 10, which is inside a pane with DOStartX 5 and DOWidth 20.
                            xLoc = xGB.DrawStartX + ((xGB.DrawEndX - xGB.DrawStartX) / 2)
                            If Not ((xLoc > eGlass.DOStartX) And (xLoc < (eGlass.DOStartX + eGlass.DOWidth))) Then
                                bWithinArx = False
                            Else
                                xLoc = xGB.DrawStartY + ((xGB.DrawEndY - xGB.DrawStartY) / 2)
                                If Not ((xLoc > eGlass.DOStartY) And (xLoc < (eGlass.DOStartY + eGlass.DOHeight))) Then
                                    bWithinArx = False
                                End If
                            End If
                            If bWithinArx Then
                                'Only interested in points that will exist in this glass

                                If System.Math.Abs(xGB.DrawStartX - xGB.DrawEndX) <= 0.03125 Then
                                    ' Only interested in vertical grille bars
                                    If (oGlass.DOStartX < xGB.DrawStartX And oGlass.DOStartX + oGlass.DOWidth > xGB.DrawStartX) Then
                                        ' Only interested in grille bars that at least touch this glass
                                        Select Case xGB.GrilleBarType
                                            ' Continue For moves on to the next bar in the
                                            ' pattern, so mullion bars and bars whose start
                                            ' touches a mullion never become column breaks.
                                            Case GrilleBarTypes.Mull, GrilleBarTypes.StartTouchesMull
                                                Continue For
                                        End Select
                                        Dim bSpokeBarTouchTopExists As Boolean = False

                                        ' Not binds tighter than And here, so this case covers
                                        ' bars that touch only at their end. Such a bar is left
                                        ' out if the same pattern has any TopBar, or if the pane
                                        ' has a visible "Number of Spokes" question with a value
                                        ' above zero.
                                        If Not xGB.StartTouch And xGB.EndTouch Then
                                            For Each GrilleBarAnother As GrilleBar In ewindow.Grillepattern.GrilleBars
                                                If GrilleBarAnother.GrilleBarType = GrilleBarTypes.TopBar Then
                                                    bSpokeBarTouchTopExists = True
                                                    Exit For
                                                End If
                                            Next
                                            If Not bSpokeBarTouchTopExists AndAlso eGlass.Questions("Number of Spokes") IsNot Nothing AndAlso _
                                            (eGlass.Questions("Number of Spokes").CurrentFloatValue > 0 And eGlass.Questions("Number of Spokes").Visible) Then
                                                bSpokeBarTouchTopExists = True
                                            End If
                                        End If
                                        ' The same flag is reused as a duplicate marker. It is set
                                        ' when an existing break lies within one bar thickness of
                                        ' this bar's start X.
                                        If Not bSpokeBarTouchTopExists Then
                                            'BarExistsAlready

                                            For Each dGrilleBar As GrilleBar In arColumnBreaks
                                                If System.Math.Abs(dGrilleBar.DrawStartX - xGB.DrawStartX) < Grilleapp.BarThickness Then
                                                    bSpokeBarTouchTopExists = True
                                                    Exit For
                                                End If
                                            Next
                                            'End Grid_line_Exits_already
                                            If Not bSpokeBarTouchTopExists Then
                                                arColumnBreaks.Add(xGB)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If
                ' eGlass still holds the pane where the inner loop stopped. If that pane is the
                ' target, later windows are ignored, and so is the gap search for this window.
                If (eGlass Is oGlass) Then Exit For

                ' Each unordered pair of panes in the window is tested. xGlass becomes the left
                ' pane and xjGlass the right pane only when a strict horizontal gap separates
                ' them. Pairs that overlap or touch are skipped.
                If ewindow.glass.Count > 1 Then
                    For i = 0 To ewindow.glass.Count - 1
                        For j = i + 1 To ewindow.glass.Count - 1
                            bSkip = False
                            If (ewindow.glass(i).DOStartX + ewindow.glass(i).DOWidth < ewindow.glass(j).DOStartX) Then
                                xGlass = ewindow.glass(i)
                                xjGlass = ewindow.glass(j)
                            ElseIf (ewindow.glass(j).DOStartX + ewindow.glass(j).DOWidth < ewindow.glass(i).DOStartX) Then
                                xGlass = ewindow.glass(j)
                                xjGlass = ewindow.glass(i)
                            Else
                                bSkip = True
                            End If

                            If Not bSkip Then
                                ' If any pane of this pattern's own glass sits wholly inside the
                                ' gap, no break is placed in that gap.
                                For xj = 0 To Me.glass.Count - 1
                                    If (xGlass.DOStartX + xGlass.DOWidth < Me.glass(xj).DOStartX) And (Me.glass(xj).DOStartX + Me.glass(xj).DOWidth < xjGlass.DOStartX) Then
                                        bSkip = True
                                    End If
                                Next
                            End If

                            If Not bSkip Then
                                ' The break goes at the centre of the gap. For example, a left
                                ' pane at DOStartX 0 with DOWidth 10 and a right pane at DOStartX
                                ' 14 give 10 + (14 - 10) / 2 = 12.
                                xLoc = xGlass.DOStartX + xGlass.DOWidth + (xjGlass.DOStartX - (xGlass.DOStartX + xGlass.DOWidth)) / 2
                                If (xLoc > oGlass.DOStartX) And (xLoc < oGlass.DOStartX + oGlass.DOWidth) Then
                                    BarExistsAlready = False

                                    For Each dGrilleBar As GrilleBar In arColumnBreaks
                                        If System.Math.Abs(dGrilleBar.DrawStartX - xLoc) < Grilleapp.BarThickness Then
                                            BarExistsAlready = True
                                            Exit For
                                        End If
                                    Next

                                    If Not BarExistsAlready Then
                                        ' Breaks made from gaps are zero-width SimpleBars with no
                                        ' Y extent. Only their X position matters to the callers.
                                        xGB = New GrilleBar
                                        xGB.DrawStartX = xLoc
                                        xGB.DrawEndX = xLoc
                                        xGB.GrilleBarType = GrilleBarTypes.SimpleBar
                                        arColumnBreaks.Add(xGB)
                                    End If
                                End If
                            End If
                        Next j
                    Next i
                End If
            Next
lbCheckVertical:
            '
            ' Now figure out the places where the divided light lines are drawn
            '
            Dim ix As Integer = 1
            ' This second pass runs over all windows, whatever the target pane's position. eW is
            ' fetched by index ix, which starts at 1 and rises by one each pass. The pass where ix
            ' reaches the window count is skipped.
            Dim eW As AWindow
            For Each ewindow In Me.grilleEngine.Windows
                If ix <= Me.grilleEngine.Windows.Count - 1 Then
                    eW = Me.grilleEngine.Windows.Item(ix)
                    If eW.StartX >= ewindow.StartX + ewindow.Width Then
                        ' The break goes halfway across the gap between the two windows, and only
                        ' when eW starts at or after the end of the current window. For example, a
                        ' window with StartX 0 and Width 30 and eW at StartX 34 give 32.
                        xLoc = ewindow.StartX + ewindow.Width + (eW.StartX - ewindow.StartX - ewindow.Width) / 2
                        If (oGlass.DOStartX < xLoc) And (oGlass.DOStartX + oGlass.DOWidth > xLoc) Then
                            BarExistsAlready = False

                            For Each GrilleBarTarget As GrilleBar In arColumnBreaks
                                If System.Math.Abs(GrilleBarTarget.DrawStartX - xLoc) < Grilleapp.BarThickness Then
                                    BarExistsAlready = True
                                    Exit For
                                End If
                            Next

                            If Not BarExistsAlready Then
                                xGB = New GrilleBar
                                xGB.DrawStartX = xLoc
                                xGB.DrawEndX = xLoc
                                xGB.GrilleBarType = GrilleBarTypes.SimpleBar
                                arColumnBreaks.Add(xGB)
                            End If
                        End If
                    End If
                End If
                ix += 1
            Next
            'Special handling for the Chevron, where the window could be sliced down the middle
            'With only specifc locations being valid (those designated by the window's hub)
            'So, we need to restrict the vertial column breaks for thie pattern to just said window's hub
            If arColumnBreaks.Count > 0 AndAlso oGlass.Questions("Hub Type").CurrentStringValue = "Small Open Hub" Then
                ' The hub positions are relative to the window, so window.StartX is added before
                ' they are compared with break positions or turned into bars.
                Dim SmallOpenHubLocations() As Single = GetSmallOpenHubXLocs(Joineryi, oGlass)
                If Not SmallOpenHubLocations Is Nothing Then
                    ' Bars near the hub are trimmed only when exactly two hub positions come back.
                    ' Sorting puts the left edge at index 0 and the right edge at index 1.
                    If UBound(SmallOpenHubLocations) = 1 Then
                        'Also, we need to make sure none of the bars that can exist are within the minimum distance of the Small open hub design location
                        Array.Sort(SmallOpenHubLocations)

                        Select Case window.WindowType
                            Case WindowTypes.Chevron_Circle, WindowTypes.Chevron_Semicircle, _
                            WindowTypes.Sunburst_Round_Top, WindowTypes.Sunburst_Semicircle
                                Dim ArTooCloseToHub As GrilleBarList
                                ArTooCloseToHub = New GrilleBarList
                                For Each xGB In arColumnBreaks
                                    ' Breaks strictly between left hub minus MinDistance and right
                                    ' hub plus MinDistance are removed. For example, with hubs at
                                    ' 10 and 14, StartX 100 and MinDistance 2, any break between
                                    ' 108 and 116 goes.
                                    If xGB.DrawStartX > SmallOpenHubLocations(0) + window.StartX - grilleApp.MinDistance And xGB.DrawStartX < SmallOpenHubLocations(1) + window.StartX + grilleApp.MinDistance Then
                                        ArTooCloseToHub.Add(xGB)
                                    End If
                                Next
                                ' Removal waits until the scan is finished, so arColumnBreaks is
                                ' not changed while it is being enumerated.
                                If Not ArTooCloseToHub Is Nothing AndAlso ArTooCloseToHub.Count > 0 Then
                                    'now remove them from the list
                                    For Each xGB In ArTooCloseToHub
                                        arColumnBreaks.Remove(xGB)
                                    Next
                                End If
                        End Select
                    End If
                    'Now, we add the column breaks to control the hub locations of the chevron, so that no matter what the window is split by the hub
                    For xj = 0 To UBound(SmallOpenHubLocations)
                        NewGrilleBar = New GrilleBar
                        NewGrilleBar.DrawStartX = SmallOpenHubLocations(xj) + window.StartX
                        NewGrilleBar.DrawEndX = SmallOpenHubLocations(xj) + window.StartX
                        NewGrilleBar.GrilleBarType = GrilleBarTypes.SimpleBar
                        arColumnBreaks.Add(NewGrilleBar)
                    Next
                End If
            End If
            ' For non-symmetrical adjusted alignment, the gathered breaks are replaced by a
            ' mirrored set that is symmetric about the window centre.
            If Joineryi.VerticalAlignment = VerticalAlignmentOptions.Adjusted_Alignment_For_Non_Symmetrical_Alignment Then
                arColumnBreaks = Me.GetAdjustedAlignmentPreviousBars(oGlass, arColumnBreaks, Joineryi)
            End If
        End If

        ' The custom hook always runs last, including the path with no grilleEngine. It either
        ' returns its own list or leaves the current list in place.
        arColumnBreaks = Me.GetCustomPreviousBars(oGlass, arColumnBreaks, Joineryi)
        Return arColumnBreaks
    End Function


    ''' <summary>
    ''' Each non-null selected connection point whose X lies strictly inside the pane's horizontal
    ''' DO span becomes a zero-width SimpleBar at that X. Points on the edge are left out.
    ''' </summary>
    Public Overridable Function GetPreviousPoints(ByVal oGlass As Glass) As GrilleBarList
        Dim arReturn As GrilleBarList = New GrilleBarList
        Dim NewGrilleBar As GrilleBar

        For Each xPoint As Point In Me.SelectedConnectionPoints

            If Not xPoint Is Nothing Then
                If ((xPoint.x > oGlass.DOStartX) And (xPoint.x < oGlass.DOStartX + oGlass.DOWidth)) Then
                    NewGrilleBar = New GrilleBar
                    NewGrilleBar.DrawStartX = xPoint.X
                    NewGrilleBar.DrawEndX = xPoint.X
                    NewGrilleBar.GrilleBarType = GrilleBarTypes.SimpleBar
                    arReturn.Add(NewGrilleBar)
                End If
            End If
        Next
        Return arReturn
    End Function


    ''' <summary>
    ''' Returns True only for a non-empty list that passes the spacing and answer checks. An empty
    ''' list returns False and leaves every ByRef output untouched.
    ''' </summary>
    Public Overridable Function ValidatePreviousGrilleBars(ByVal oGlass As Glass, ByVal oGBs As GrilleBarList, _
                   ByRef NumWideHigh As Integer, _
      Optional ByRef NumRad As Integer = 0, _
      Optional ByRef Hub As HubTypes = HubTypes.OpenHub) As Boolean

        Dim TopPos As Single
        Dim BottomPos As Single
        Dim LeftPos As Single
        Dim RightPos As Single
        Dim dType As WindowTypes
        Dim i As Integer
        Dim bOK As Boolean

        ' The shape returned in dType drives the window-type branches below.
        Call GetGlassShape(oGlass, dType)

        If oGBs.Count > 0 Then
            Dim RadDistance As Single = Me.Grilleapp.MinDistance
            Dim DistBetween As Single = Me.Grilleapp.BarThickness
            bOK = True

            Dim JI As JoineryInfoSunburst = GetJoineryTypeForPatternSunburst(oGlass)

            Dim bHub As Boolean

            ' The type of the first bar decides which coordinate is compared. For a
            ' VerticalGrilleBar list, any two bars whose DrawStartY values are closer than
            ' MinDistance fail. NumWideHigh gets the count even when the check fails.
            If oGBs(0).GrilleBarType = GrilleBarTypes.VerticalGrilleBar Then
                GetDOHeight(oGlass, Window, TopPos, BottomPos, JI)
                For Each GB1 As GrilleBar In oGBs
                    Dim h As Single = GB1.DrawStartY
                    For Each GB2 As GrilleBar In oGBs
                        If Not GB2 Is GB1 Then
                            If Math.Abs(h - GB2.DrawStartY) < RadDistance Then
                                bOK = False
                                Exit For
                            End If
                        End If
                    Next
                    If Not bOK Then Exit For
                Next
                NumWideHigh = oGBs.Count
            Else
                GetDOWidth(oGlass, Window, LeftPos, RightPos, JI)

                For Each GB1 As GrilleBar In oGBs
                    Dim h As Single = GB1.DrawStartX
                    For Each GB2 As GrilleBar In oGBs
                        If Not GB2 Is GB1 Then
                            If Math.Abs(h - GB2.DrawStartX) < RadDistance Then
                                Dim bTooClose As Boolean = False
                                ' With a Small Open Hub, two close bars are still allowed if every
                                ' hub position lies within 1/128 of one of them. These are the
                                ' breaks placed at the hub, which may sit closer together than
                                ' MinDistance.
                                If oGlass.Questions("Hub Type").CurrentStringValue = "Small Open Hub" Then
                                    'special case for chevron - there are sometimes column breaks placed by the program
                                    'to separate the windoe across the hub, which of commument is able to be thinner
                                    Dim arbCloseArch As New List(Of Boolean)
                                    Dim SmallOpenHubLocations() As Single = GetSmallOpenHubXLocs(JI, oGlass)
                                    If Not SmallOpenHubLocations Is Nothing AndAlso SmallOpenHubLocations.Length > 0 Then
                                        For Each xSingle As Single In SmallOpenHubLocations
                                            bTooClose = False
                                            If Math.Abs(xSingle - h) <= (1 / 128) Or Math.Abs(xSingle - GB2.DrawStartX) <= (1 / 128) Then
                                                bTooClose = True
                                            End If
                                            arbCloseArch.Add(bTooClose)
                                        Next
                                        'For bOK to be true, all items in arbCloseArch need to be listed as true
                                        bTooClose = False
                                        ' The loop keeps the last flag it read and stops at the
                                        ' first False. So bTooClose ends True only when every hub
                                        ' position matched.
                                        If arbCloseArch.Count = SmallOpenHubLocations.Length Then
                                            For Each bOKEnumItem As Boolean In arbCloseArch
                                                bTooClose = bOKEnumItem
                                                If Not bTooClose Then
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                                If Not bTooClose Then
                                    bOK = False
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    If Not bOK Then Exit For
                Next

                If bOK Then
                    Dim NumWide As Integer = oGBs.Count

                    Select Case dType
                        Case WindowTypes.Chevron_Circle, WindowTypes.Chevron_Arch, WindowTypes.Chevron_Elliptical, WindowTypes.Chevron_Semicircle, _
                            WindowTypes.Gothic_Arch, WindowTypes.Sunburst_Round_Top, WindowTypes.Round_Top, WindowTypes.Sunburst_Semicircle, _
                            WindowTypes.Sunburst_Segmental_Arch
                            ' For arched and round shapes, only bars left of the centre (LeftPos +
                            ' RightPos / 2) are counted. Each one stands for a mirrored pair, so
                            ' NumWide rises by 2 and i by 1. A bar within half a bar thickness of
                            ' the centre marks a split hub.
                            NumWide = 0
                            i = 0
                            For Each GB1 As GrilleBar In oGBs
                                Select Case dType
                                    Case WindowTypes.Chevron_Circle, WindowTypes.Chevron_Semicircle, WindowTypes.Sunburst_Round_Top, _
                                        WindowTypes.Sunburst_Semicircle
                                        ' For circles, semicircles and round tops, the margin left
                                        ' of the centre is the pane's DOStartY offset from the
                                        ' window's StartY. Other shapes use one bar thickness.
                                        If (GB1.DrawStartX > LeftPos) And _
                                        GB1.DrawStartX < LeftPos + RightPos / 2 - (oGlass.DOStartY - Me.Window.StartY) Then
                                            NumWide += 2
                                            i += 1
                                        ElseIf (GB1.DrawStartX - DistBetween / 2 < LeftPos + RightPos / 2) And (GB1.DrawStartX + DistBetween / 2 > LeftPos + RightPos / 2) Then
                                            bHub = True
                                        End If
                                    Case Else
                                        If (GB1.DrawStartX > LeftPos) And _
                                        GB1.DrawStartX < LeftPos + RightPos / 2 - DistBetween Then
                                            NumWide += 2
                                            i += 1
                                        ElseIf (GB1.DrawStartX - DistBetween / 2 < LeftPos + RightPos / 2) And (GB1.DrawStartX + DistBetween / 2 > LeftPos + RightPos / 2) Then
                                            bHub = True
                                        End If
                                End Select
                            Next
                            ' The centre adds 2 when a bar sits on the hub and 1 when it does not.
                            ' For example, two left bars and no centre bar give NumWide 5 and i 2,
                            ' and a centre bar raises NumWide to 6.
                            If bHub Then
                                NumWide += 2
                            Else
                                NumWide += 1
                            End If

                            Select Case dType
                                Case WindowTypes.Sunburst_Segmental_Arch, WindowTypes.Chevron_Elliptical
                                    ' A lower rectangle pattern sets i to -1, which skips the
                                    ' radius-bar answer check below.
                                    If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                        i = -1
                                    End If
                            End Select
                        Case Else
                            ' For other shapes the bars split the pane into count + 1 sections.
                            ' Shapes other than Rectangle also use the bare count as the
                            ' radius-bar number. For example, three bars on a rectangle give
                            ' NumWide 4 and i 0.
                            If dType <> WindowTypes.Rectangle Then
                                i = NumWide
                            End If
                            NumWide = NumWide + 1
                    End Select

                    If NumWide >= 2 Or i > 0 Then
                        Dim ans As Answer

                        If i > 0 Then
                            ' The radius-bar answer is looked up by the text form of i and must
                            ' exist. For shapes outside the list, it must also be visible while
                            ' the question's current value is non-zero.
                            ans = oGlass.Questions("Number Of Radius Bars").Answers(CStr(i))
                            If ans Is Nothing Then
                                bOK = False
                            Else
                                Select Case dType
                                    Case WindowTypes.Chevron_Arch, WindowTypes.Chevron_Gothic_Arch, WindowTypes.Chevron_Elliptical, WindowTypes.Chevron_Square_Top, _
                                    WindowTypes.Sunburst_Gothic_Arch, WindowTypes.Sunburst_Square_Top, WindowTypes.Sunburst_Segmental_Arch
                                        'Nothing
                                    Case Else

                                        If oGlass.Questions("Number Of Radius Bars").CurrentFloatValue <> 0 Then
                                            If Not ans.Visible Then
                                                bOK = False
                                            End If
                                        End If
                                End Select
                            End If
                        End If

                        If oGlass.Questions("Number Wide").Visible Then
                            JI = GetJoineryTypeForPatternSunburst(oGlass)
                            ' The "Number Wide" answer key is NumWide when the joinery measures
                            ' against opening height, and NumWide - 1 otherwise.
                            If JI.WideHighReference = WideHighReference.OpeningHeight Then
                                ans = oGlass.Questions("Number Wide").Answers(CStr(NumWide))
                            Else
                                ans = oGlass.Questions("Number Wide").Answers(CStr(NumWide - 1))
                            End If
                            If ans Is Nothing Then
                                bOK = False
                            Else
                                If Not ans.Visible Then
                                    bOK = False
                                End If
                            End If
                        End If

                        ' Outputs are written only on this path. Hub becomes SplitHub only when a
                        ' centre bar was found, otherwise it keeps the value the caller passed in.
                        NumRad = i
                        NumWideHigh = NumWide

                        If bHub Then Hub = HubTypes.SplitHub
                    Else
                        bOK = False
                    End If
                End If
            End If

        End If

        Return bOK
    End Function

    ''' <summary>
    ''' The hook receives a copy of the list, so it can add or remove bars without changing the
    ''' caller's list. An empty input never reaches the hook. When the hook returns Nothing, the
    ''' original list is returned unchanged.
    ''' </summary>
    Private Function GetCustomPreviousBars(ByVal oGlass As Glass, ByVal PrevGBList As GrilleBarList, ByVal JoineryI As JoineryInfoSunburst) As GrilleBarList
        'Returns: 
        '           - Nothing if something goes wrong
        '           - The ListOfBars if all goes well

        Dim RetList As GrilleBarList = Nothing

        Dim CustomPrevGBs As GrilleBarList
        Dim NewBarList As GrilleBarList = New GrilleBarList

        'Pull in all the Previous Bars 
        'PULL CUSTOM BARS
        If PrevGbList.Count > 0 Then
            'Make sure there are previous bars. That is just the simplest way
            NewBarList.AddRange(PrevGBList)
            CustomPrevGBs = Me.CustomizePreviousBars(oGlass, Me.Window, NewBarList, JoineryI)
            If Not IsNothing(CustomPrevGBs) Then RetList = CustomPrevGBs
        End If
        If IsNothing(RetList) Then RetList = PrevGBList 'OK, So the custom bars were nothing, so ignore that stuff, and return the preset prevbarlist instead, for just more processing

        Return RetList
    End Function

    ''' <summary>
    ''' Derived patterns override this to adjust the default breaks. The base version returns
    ''' Nothing, which GetCustomPreviousBars reads as "keep the defaults".
    ''' </summary>
    Public Overridable Function CustomizePreviousBars( _
ByVal oGlass As Glass, _
ByVal window As AWindow, _
ByVal DefaultPrevGBs As GrilleBarList, _
ByVal JoineryI As JoineryInfo) As GrilleBarList

        'Make changes/additions/subtractions from the 
        'DefaultPrevGBs parameter and return that item
        '      If an error ocurs, return nothing
        Return Nothing
    End Function

    ''' <summary>
    ''' Needs at least two bars, otherwise the input list comes back as it is. Each sorted bar is
    ''' paired with its mirror from the other end, and both are moved to the average of their
    ''' distances from the nearer window edge. For example, with StartX 0, Width 100 and bars at 20
    ''' and 90, the offsets 20 and 10 average to 15, giving bars at 15 and 85.
    ''' </summary>
    Private Function GetAdjustedAlignmentPreviousBars(ByVal oGlass As Glass, ByRef PrevGBList As GrilleBarList, ByVal JoineryI As JoineryInfo) As GrilleBarList
        If Not PrevGBList Is Nothing AndAlso PrevGBList.Count > 1 Then
            Dim xLocSort(PrevGBList.Count - 1) As Single
            Dim NewXLocs(PrevGBList.Count - 1) As Single
            For i As Integer = 0 To UBound(xLocSort)
                xLocSort(i) = PrevGBList(i).DrawStartX
            Next
            Array.Sort(xLocSort)
            For i As Integer = 0 To UBound(xLocSort) / 2
                NewXLocs(i) = Me.window.StartX + (xLocSort(i) - Me.window.StartX + (Me.window.StartX + Me.window.Width - xLocSort(UBound(xLocSort) - i))) / 2
                NewXLocs(UBound(NewXLocs) - i) = Me.window.StartX + Me.window.Width - (NewXLocs(i) - Me.window.StartX)
            Next
            ' The result keeps the bar count but rebuilds every bar as a zero-width SimpleBar. Any
            ' other data on the incoming bars is dropped.
            Dim NewPrevGBList As New GrilleBarList
            For i As Integer = 0 To UBound(NewXLocs)
                Dim NewGrilleBar As New GrilleBar(GrilleBarTypes.SimpleBar)
                NewGrilleBar.DrawStartX = NewXLocs(i)
                NewGrilleBar.DrawEndX = NewGrilleBar.DrawStartX
                NewPrevGBList.Add(NewGrilleBar)
            Next
            Return NewPrevGBList
        End If
        'do nothing
        Return PrevGBList
    End Function

    ''' <summary>
    ''' Every limit is set to -1, which callers read as "no limit". For Gothic Arch and Round Top
    ''' panes that have a "Number of Spokes" question, only the answers 4, 6 and 8 are made visible.
    ''' "Unanswered" keeps its current visibility, and every other answer is hidden. This changes
    ''' the question's answers in place.
    ''' </summary>
    Public Overridable Sub GetCompanyMaximums(ByVal oGlass As Glass, ByRef NumberWide As Integer, ByRef NumberHigh As Integer, ByRef NumberOfRadiusBars As Integer)
        'Get the max allowed for the company stored in the database
        'called from DetermineDefaultNumberWide
        'Set values to -1 to be ignored
        NumberWide = -1
        NumberOfRadiusBars = -1
        NumberHigh = -1
        Dim QNumberOfSpokes As Question = oGlass.Questions("Number of Spokes") 'FOR NOW ONLY
        If Not IsNothing(QNumberOfSpokes) Then
            Select Case oGlass.GlassShape
                Case WindowTypes.Gothic_Arch, WindowTypes.Round_Top
                    For Each ans As Answer In QNumberOfSpokes.Answers
                        Select Case ans.BackendName
                            Case 4.ToString, 6.ToString, 8.ToString
                                ans.Visible = True
                            Case "Unanswered"
                            Case Else
                                ans.Visible = False
                        End Select
                    Next
            End Select


        End If
        'Currently the window system can only make 99 wide
        'So, NumberWide, NumberHigh should be set to -1
    End Sub

#End Region

End Class
