' Collects the horizontal and vertical bar positions that earlier steps of the grille engine have
' already placed, so that the pattern for one glass can line up with them, and checks a set of
' such positions against minimum spacing rules. The two collectors walk grilleEngine.Steps in
' order, up to the window that holds the target glass. They take bars from earlier glass whose
' position falls inside the target opening, then add bars at the midpoints of gaps between
' separate openings and between neighbouring windows. A candidate is kept only when no collected
' bar lies within three quarters of a bar thickness of it. Both collectors pass their list through
' GetCustomPreviousBars last, and the horizontal one can first extend it with evenly spaced bars
' when MatchTopEdgeDLO is set. All of them read the class members JoineryI, Grilleapp, window and
' glass.
Imports System.Math
Imports ZALDETIA.DataObject
Imports ZALDETIA.Foundation.Glass.DivisionType
Imports ZALDETIA.Foundation.Glass.GrilleBar
Imports TormeVex
Imports TormeVex.GeneralMath
Imports TormeVex.StringMethods
Imports TormeVex.MoniterSpecifics
Imports APP = ZALDETIA.Foundation


Partial Public Class GP25
    Inherits clsGrillePattern

#Region "Joinery Info"

#End Region

    ''' <summary>
    ''' Returns horizontal bars for oGlass, each positioned by DrawStartY: bars brought through from
    ''' earlier glass, midpoints of vertical gaps between openings, mull midpoints from
    ''' GetPreviousHorizontalMulls and, under MatchTopEdgeDLO, a bar matched to an earlier top edge
    ''' plus evenly spaced bars above it.
    ''' </summary>
    Private Function GetPreviousHorizontalGrilleBars(ByVal oGlass As Glass) As GrilleBarList

        Dim x As Integer
        Dim MinSoeChange As Single
        Dim NewGB As Boolean
        Dim BarThickness As Single
        Dim DOHeight As Single
        Dim LOHeight As Single
        Dim XCenter As Single
        Dim DOLOC As Single
        Dim DOWidth As Single
        Dim glassDOY As Single
        Dim glassDOH As Single

        Dim PrevGBList As New GrilleBarList
        Dim grillebar As GrilleBar

        Dim gbthatwascreated As Boolean = False
        Dim maxdrawend As Single

        Dim minsocstart As Single = 0

        Dim bCustomValidation As Boolean = True

        ' maxdrawend starts high so that the first sorted position replaces it and it then tracks
        ' the lowest position, while minsocstart starts at 0 and tracks the highest.
        maxdrawend = 999  'SMM775
        bCustomValidation = True

        ' fakegb only carries a Y value, the highest qualifying top edge of an earlier glass;
        ' while it stays 0 no matched bar is added at 287.
        Dim fakegb As GrilleBar
        fakegb = New GrilleBar
        fakegb.DrawStartY = 0

        Dim offset As Single

        Dim prevgb As GrilleBar  'SMM42847
        Dim gb As GrilleBar
        Dim gbarray() As Double
        Dim MinDLOOffset As Single
        Dim MinDLOOffset_First As Single
        Dim minsoceendadlo As Single
        Dim numbergb As Single
        Dim gbsize As Single
        Dim i As Integer
        Dim j As Integer
        Dim GBMinDlOY As Single
        Dim SOEStep As [Step]
        Dim SOEWindow As AWindow
        Dim numbergenerated As Integer   'gbs generated from daylight
        Dim prevglass As Glass
        Dim lowerglass As Glass
        Dim nextglass As Glass
        Dim validation As Boolean

        Dim JI As JoineryInfo

        Dim midpointdlo As Single

        If Not grilleEngine Is Nothing Then

            BarThickness = Grilleapp.BarThickness

            ' With CheckNoMinDistance both offsets stay 0, so the upper limit at 112 is only half
            ' a bar below the top of the target opening.
            Select Case (JoineryI.BringThroughValidation)
                Case GP25.BringThroughValidationOptions.CheckNoMinDistance
                Case Else
                    MinDLOOffset = JoineryI.MinDLODistance
                    MinDLOOffset_First = JoineryI.MinDLODistance_First
            End Select

            ' Steps are walked in engine order, and the walk ends at 275 after the step whose
            ' window holds oGlass.
            For Each SOEStep In grilleEngine.Steps

                SOEWindow = SOEStep.window

                If Not SOEWindow.Grillepattern Is Nothing Then

                    For Each prevglass In SOEWindow.glass

                        ' In the window that holds oGlass, only glass listed ahead of it
                        ' contribute bars; in other windows every glass contributes.
                        If prevglass Is oGlass Then
                            Exit For
                        End If

                        ' The LOHeight and DOHeight passed here are read below as the bottom and
                        ' the height of the target opening.
                        GetDOHeight(oGlass, window, LOHeight, DOHeight, JoineryI)

                        'SMM854
                        For Each gb In SOEWindow.Grillepattern.GrilleBars

                            If gb.GrilleBarType <> GrilleBarTypes.glassline Then

                                ' A bar counts as horizontal when its end Ys differ by less than
                                ' three quarters of a bar thickness and it has no radius: with
                                ' thickness 1, ends at 20 and 20.5 qualify, ends at 20 and 21 do
                                ' not.
                                If gb.DrawStartY + (3 * BarThickness / 4) > gb.DrawEndY And gb.DrawStartY - (3 * BarThickness / 4) < gb.DrawEndY And Not (gb.Radius > 0) Then

                                    XCenter = gb.DrawStartX + ((gb.DrawEndX - gb.DrawStartX) / 2)

                                    ' Both the bar's centre X and its start Y must lie strictly
                                    ' inside the earlier glass's opening, so a bar lying exactly
                                    ' on an edge is ignored.
                                    If XCenter > prevglass.DOStartX And XCenter < prevglass.DOStartX + prevglass.DOWidth Then
                                        If gb.DrawStartY > prevglass.DOStartY And gb.DrawStartY < prevglass.DOStartY + prevglass.DOHeight Then
                                            ' The bar must lie above the target bottom and no
                                            ' higher than the target top less half a bar and
                                            ' MinDLOOffset_First; rounding to 5 places keeps float
                                            ' noise from rejecting a bar exactly on the limit.
                                            ' Example: LOHeight 10, DOHeight 100, thickness 1,
                                            ' offset 2 gives a limit of 107.5.
                                            If gb.DrawStartY > LOHeight _
                                            And Math.Round(gb.DrawStartY, 5) <= Math.Round(LOHeight + DOHeight - (BarThickness / 2 + MinDLOOffset_First), 5) Then

                                                ' NewGB turns True when a kept bar already lies
                                                ' within three quarters of a bar thickness, and the
                                                ' bar is added only while it stays False, so the
                                                ' first bar found in each band is the one kept.
                                                NewGB = False
                                                For Each prevgb In PrevGBList
                                                    If prevgb.DrawStartY + (3 * BarThickness / 4) > gb.DrawStartY And prevgb.DrawStartY - (3 * BarThickness / 4) < gb.DrawStartY Then
                                                        NewGB = True
                                                        Exit For
                                                    End If
                                                Next
                                                If NewGB = False Then
                                                    PrevGBList.Add(gb)
                                                End If
                                            End If
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next 'prevglass

                End If

                'SMM44002: starts here
                If SOEWindow.glass.Count > 1 Then

                    ' Every unordered pair of openings in this step's window is tested for a
                    ' vertical gap between them; this pass runs even when the window has no grille
                    ' pattern.
                    For i = 0 To SOEWindow.glass.Count - 1

                        validation = False
                        For x = i + 1 To SOEWindow.glass.Count - 1

                            ' validation True means the pair is skipped: it is set when the two
                            ' openings overlap in Y, so no gap exists, or at 160 when a glass from
                            ' the class's own glass list lies wholly inside the gap.
                            validation = False
                            ' Bug 127264/127340

                            If SOEWindow.glass(i).DOStartY + SOEWindow.glass(i).DOHeight < SOEWindow.glass(x).DOStartY Then
                                lowerglass = SOEWindow.glass(i)
                                nextglass = SOEWindow.glass(x)
                            ElseIf SOEWindow.glass(x).DOStartY + SOEWindow.glass(x).DOHeight < SOEWindow.glass(i).DOStartY Then
                                lowerglass = SOEWindow.glass(x)
                                nextglass = SOEWindow.glass(i)
                            Else
                                validation = True
                            End If

                            If validation = False Then
                                For j = 0 To glass.Count - 1
                                    If lowerglass.DOStartY + lowerglass.DOHeight < glass(j).DOStartY And glass(j).DOStartY + glass(j).DOHeight < nextglass.DOStartY Then
                                        validation = True
                                    End If
                                Next
                            End If

                            If validation = False Then

                                ' The midpoint of the gap between the top of the lower opening and
                                ' the bottom of the upper one: a top at 40 and a start at 44 give
                                ' 42.
                                midpointdlo = (lowerglass.DOStartY + lowerglass.DOHeight) + ((nextglass.DOStartY - (lowerglass.DOStartY + lowerglass.DOHeight)) / 2)

                                ' The gap bar counts only when it falls strictly inside the target
                                ' opening, and it is then deduplicated against the same
                                ' three-quarter-thickness band.
                                If midpointdlo > oGlass.DOStartY And midpointdlo < oGlass.DOStartY + oGlass.DOHeight Then

                                    NewGB = False
                                    For Each prevgb In PrevGBList
                                        If prevgb.DrawStartY + (3 * BarThickness / 4) > midpointdlo And prevgb.DrawStartY - (3 * BarThickness / 4) < midpointdlo Then
                                            NewGB = True
                                            Exit For
                                        End If
                                    Next

                                    If NewGB = False Then

                                        ' Only the type and the Y positions are set on the gap
                                        ' bar; its X values are left at their defaults.
                                        gb = New GrilleBar
                                        gb.GrilleBarType = GrilleBarTypes.Horizontal
                                        gb.DrawStartY = midpointdlo
                                        gb.DrawEndY = midpointdlo
                                        PrevGBList.Add(gb)

                                    End If

                                End If
                            End If
                        Next
                    Next
                End If
                'SMM44002: ends here


                If JoineryI.MatchTopEdgeDLO = True Then
                    ' LOHeight and DOHeight are read here again, because the call at 99 never runs
                    ' when oGlass is the first glass of its window.
                    GetDOHeight(oGlass, window, LOHeight, DOHeight, JoineryI)
                    GetDOWidth(oGlass, window, DOLOC, DOWidth, JoineryI)

                    'SMM615
                    i = 0
                    ' Collects the positions of bars that start below the top of the current
                    ' window; gbarray grows one slot at a time and stays Nothing when no bar
                    ' qualifies.
                    For Each grillebar In PrevGBList
                        If grillebar.DrawStartY < window.StartY + window.Height Then
                            ReDim Preserve gbarray(i)
                            gbarray(i) = grillebar.DrawStartY
                            i += 1
                        End If
                    Next
                    If IsNothing(gbarray) = False Then
                        Array.Sort(gbarray)

                        minsoceendadlo = LOHeight

                        GBMinDlOY = minsoceendadlo

                        ' After the scan, minsocstart holds the highest position and offset holds
                        ' the spacing between the two highest positions, or the single position
                        ' minus LOHeight. Example: LOHeight 10, positions 30 and 50 give offset 20
                        ' and minsocstart 50.
                        For i = 0 To UBound(gbarray)  'SMM615

                            grillebar = New GrilleBar(GrilleBarTypes.Horizontal)
                            grillebar.DrawStartY = gbarray(i)

                            Select Case grillebar.GrilleBarType
                                Case GrilleBarTypes.Horizontal

                                    If grillebar.DrawStartY > minsocstart Then
                                        minsocstart = grillebar.DrawStartY
                                    End If

                                    If grillebar.DrawStartY < maxdrawend Then
                                        maxdrawend = grillebar.DrawStartY
                                    End If

                                    offset = grillebar.DrawStartY - GBMinDlOY
                                    GBMinDlOY = grillebar.DrawStartY
                            End Select

                        Next

                        If minsocstart > 0.0# Then

                            ' gbsize is the room between the highest bar plus half a bar and the
                            ' target top, and numbergb rounds gbsize/offset up. With LOHeight 10,
                            ' DOHeight 100, thickness 1, minsocstart 50 and offset 20, gbsize is
                            ' 59.5 and numbergb is 3.
                            gbsize = LOHeight + DOHeight - (minsocstart + Grilleapp.BarThickness / 2)

                            numbergb = GeneralMath.Round(gbsize / offset, 0, GeneralMath.RoundDirection.Up)

                            'SMM42175: SMM42223
                            If numbergb < 1 Then
                                ' bCustomValidation is never set back to True, so once the room
                                ' runs out, fakegb stays unchanged for all later steps.
                                bCustomValidation = False
                            End If

                            If bCustomValidation = True Then

                                For Each prevglass In SOEWindow.glass

                                    ' Each glass of this step's window is measured with JI, which
                                    ' carries the joinery settings but takes the head, sill and
                                    ' height light speed offsets from this step's head offset and
                                    ' the width offset from its side offset.
                                    JI = JoineryI
                                    JI.LightSpeedHeightOffset = SOEWindow.Grilleapp.LightSpeedOffsetHead
                                    JI.LightSpeed_HeadOffset = SOEWindow.Grilleapp.LightSpeedOffsetHead
                                    JI.LightSpeed_SillOffset = SOEWindow.Grilleapp.LightSpeedOffsetHead
                                    JI.LightSpeedWidthOffset = SOEWindow.Grilleapp.LightSpeedOffsetSide
                                    GetDOHeight(prevglass, SOEWindow, glassDOY, glassDOH, JI)
                                    If glassDOY + glassDOH < LOHeight + DOHeight Then
                                        'SMM43986
                                        If glassDOY + glassDOH > fakegb.DrawStartY And glassDOY + glassDOH < LOHeight + DOHeight - (Grilleapp.BarThickness + JoineryI.MinDLODistance) Then
                                            fakegb.DrawStartY = glassDOY + glassDOH
                                        End If
                                    End If

                                Next

                            End If

                        End If
                    End If
                End If

                ' Stops the step walk once prevglass is oGlass, so no later step contributes.
                If prevglass Is oGlass Then Exit For

            Next

        End If

        ' Mull bars are added before the matched-top-edge logic, so its duplicate check and its
        ' spacing scan both see them.
        GetPreviousHorizontalMulls(oGlass, window, PrevGBList)

        If JoineryI.MatchTopEdgeDLO = True Then

            If Not IsNothing(fakegb) Then

                If fakegb.DrawStartY > 0.0# Then

                    gb = New GrilleBar
                    ' The matched bar sits MatchDLOOffset above the tracked top edge.
                    ' gbthatwascreated records that this bar was added, and only then are the
                    ' spaced bars at 371 generated.
                    gb.DrawStartY = fakegb.DrawStartY + JoineryI.MatchDLOOffset
                    gb.DrawEndY = fakegb.DrawStartY + JoineryI.MatchDLOOffset

                    NewGB = False
                    For Each prevgb In PrevGBList
                        If Abs(prevgb.DrawStartY - gb.DrawStartY) < 3 * Grilleapp.BarThickness / 4 Then
                            NewGB = True
                            Exit For
                        End If
                    Next

                    If NewGB = False Then
                        gbthatwascreated = True
                        PrevGBList.Add(gb)
                    End If

                End If

            End If

            'SMM615
            i = 0
            ' Repeats the earlier position scan on the final list, which now also holds the mull
            ' bar and the matched bar.
            For Each grillebar In PrevGBList
                If grillebar.DrawStartY < window.StartY + window.Height Then
                    ReDim Preserve gbarray(i)
                    gbarray(i) = grillebar.DrawStartY
                    i += 1
                End If
            Next
            If IsNothing(gbarray) = False Then
                Array.Sort(gbarray)

                GetDOWidth(oGlass, window, DOLOC, DOWidth, JoineryI)
                GetDOHeight(oGlass, window, LOHeight, DOHeight, JoineryI)

                minsoceendadlo = LOHeight
                GBMinDlOY = minsoceendadlo

                For i = 0 To UBound(gbarray)
                    grillebar = New GrilleBar(GrilleBarTypes.Horizontal)
                    grillebar.DrawStartY = gbarray(i)

                    Select Case grillebar.GrilleBarType

                        Case GrilleBarTypes.Horizontal

                            If grillebar.DrawStartY > minsocstart Then
                                minsocstart = grillebar.DrawStartY
                            End If

                            If grillebar.DrawStartY < maxdrawend Then
                                maxdrawend = grillebar.DrawStartY
                            End If

                            offset = grillebar.DrawStartY - GBMinDlOY
                            GBMinDlOY = grillebar.DrawStartY

                    End Select

                Next

                ' Generated bars need both a positive spacing and a positive highest position.
                If offset > 0.0# And minsocstart > 0.0# Then

                    ' Example: LOHeight 0, DOHeight 100 and positions 20 and 40 give offset 20,
                    ' gbsize 60 and numbergb 3, so centre-line spacing is 20 and two bars are
                    ' generated.
                    gbsize = LOHeight + DOHeight - minsocstart

                    numbergb = GeneralMath.Round(gbsize / offset, 0, GeneralMath.RoundDirection.Up)

                    If JoineryI.DivisionType = GP25.DivisionType.Equal_Daylights Then
                        gbsize = gbsize - (Grilleapp.BarThickness / 2)

                        Select Case oGlass.GlassShape
                            Case Is = WindowTypes.SemicircleGlass
                            Case Is = WindowTypes.CircleGlass

                        End Select

                        ' Equal_Daylights first removes half a bar, then splits what remains, less
                        ' the numbergb-1 bars in between, into numbergb equal openings: gbsize 60,
                        ' thickness 1 and numbergb 3 give (59.5 - 2) / 3 ≈ 19.17; other division
                        ' types use the plain centre spacing gbsize / numbergb.
                        MinSoeChange = (gbsize - ((numbergb - 1) * Grilleapp.BarThickness)) / numbergb
                    Else
                        MinSoeChange = gbsize / numbergb
                    End If
                    ' One bar fewer than the number of spaces, since the top edge closes the last
                    ' space.
                    numbergenerated = numbergb - 1
                    If gbthatwascreated = True Then
                        For i = 1 To numbergenerated

                            gb = New GrilleBar
                            Select Case JoineryI.DivisionType
                                Case GP25.DivisionType.Equal_CenterLines
                                    ' Each new bar is placed from the list's last entry, which is
                                    ' the matched bar on the first pass and the newest generated
                                    ' bar after that; Equal_Daylights adds a full bar thickness to
                                    ' the daylight size.
                                    gb.DrawStartY = PrevGBList(PrevGBList.Count - 1).DrawStartY + MinSoeChange
                                Case GP25.DivisionType.Equal_Daylights
                                    gb.DrawStartY = (PrevGBList(PrevGBList.Count - 1).DrawStartY) + MinSoeChange + Grilleapp.BarThickness
                            End Select
                            gb.DrawEndY = gb.DrawStartY

                            NewGB = False
                            For Each prevgb In PrevGBList
                                ' Here duplicates are matched by rounding to 2 places rather than
                                ' by the bar band. A skipped bar leaves the last entry unchanged,
                                ' so the next pass computes the same spot again.
                                If Math.Round(prevgb.DrawStartY, 2) = Math.Round(gb.DrawStartY, 2) Then
                                    NewGB = True
                                    Exit For
                                End If
                            Next
                            If NewGB = False Then
                                PrevGBList.Add(gb)
                            End If
                        Next
                    End If

                End If
            End If
        End If

        ' The list returned by GetCustomPreviousBars replaces the collected one; this also happens
        ' with an empty list when grilleEngine is Nothing.
        PrevGBList = GetCustomPreviousBars(oGlass, PrevGBList, JoineryI)  'SMM41837
        Return PrevGBList

    End Function

    ''' <summary>
    ''' Adds horizontal bars in place to the caller's list at the midpoints between each step's
    ''' window and the next step's window, when a midpoint falls inside the target opening; returns
    ''' True if at least one bar was added.
    ''' </summary>
    Private Function GetPreviousHorizontalMulls(ByVal oGlass As Glass,
    ByVal window As AWindow,
    ByRef PrevGBList As GrilleBarList) As Boolean

        Dim loopfirst As Integer = 0
        Dim soeStep As [Step] = Nothing
        Dim soeendwindow As AWindow = Nothing
        Dim NewGB As Boolean = False
        Dim grillebar As GrilleBar = Nothing
        Dim BarThickness As Single = 0
        Dim LowerGB As GrilleBar = Nothing
        Dim GBInsertedFlag As Boolean = False

        If Not PrevGBList Is Nothing AndAlso Not oGlass Is Nothing AndAlso Not window Is Nothing Then

            If window.GrilleEngine Is Nothing Then Return False

            If Not Grilleapp Is Nothing Then BarThickness = Grilleapp.BarThickness

            ' Mull bars are added only when the list already holds bars, so an empty list comes
            ' back empty and the function returns False.
            If PrevGBList.Count > 0 Then

                ' loopfirst indexes the step after the current one; the last step has no successor
                ' and is skipped by the guard at 433.
                loopfirst = 1

                For Each soeStep In window.GrilleEngine.Steps

                    Dim nextwindow As AWindow
                    Dim soeylocation As Single = 0
                    soeendwindow = soeStep.window
                    If Not loopfirst > window.GrilleEngine.Steps.Count - 1 Then   'SMM854
                        nextwindow = window.GrilleEngine.Steps(loopfirst).window

                        ' The location is set when the next window is in the next grid row, or at
                        ' 442 when it starts at or above this window's top; both give the same
                        ' midpoint, so a window from 0 with height 50 and a next window at 52 give
                        ' 51.
                        If soeendwindow.GridPositions(0).Row + 1 = nextwindow.GridPositions(0).Row Then

                            soeylocation = soeendwindow.StartY + soeendwindow.Height + ((nextwindow.StartY - soeendwindow.StartY - soeendwindow.Height) / 2)

                        End If

                        If nextwindow.StartY >= soeendwindow.StartY + soeendwindow.Height Then

                            soeylocation = soeendwindow.StartY + soeendwindow.Height + ((nextwindow.StartY - soeendwindow.StartY - soeendwindow.Height) / 2)

                        End If

                        ' A location of 0 means neither condition held, so nothing is added; a
                        ' midpoint at or below 0 is skipped as well.
                        If soeylocation > 0 Then

                            If oGlass.DOStartY < soeylocation And oGlass.DOStartY + oGlass.DOHeight > soeylocation Then   'SMM767

                                NewGB = False
                                For Each grillebar In PrevGBList
                                    ' When BarThickness stays 0 because Grilleapp is Nothing the
                                    ' band is empty, so no bar ever counts as a duplicate.
                                    If grillebar.DrawStartY + (3 * BarThickness / 4) > soeylocation And grillebar.DrawStartY - (3 * BarThickness / 4) < soeylocation Then
                                        NewGB = True
                                        Exit For
                                    End If
                                Next

                                If NewGB = False Then

                                    LowerGB = New GrilleBar

                                    LowerGB.DrawStartY = soeylocation
                                    LowerGB.DrawEndY = soeylocation
                                    LowerGB.GrilleBarType = GrilleBarTypes.Horizontal


                                    PrevGBList.Add(LowerGB)
                                    GBInsertedFlag = True

                                End If

                            End If

                        End If
                        loopfirst += 1
                    End If

                Next

            End If

        End If
        Return GBInsertedFlag

    End Function

    ''' <summary>
    ''' Returns vertical bars for oGlass, each positioned by DrawStartX: bars brought through from
    ''' earlier glass, midpoints of horizontal gaps between openings, and mull midpoints between
    ''' neighbouring windows of grilleEngine.Windows, then applies the alignment and custom
    ''' adjustments.
    ''' </summary>
    Private Function GetPreviousVerticalGrilleBars(ByVal oGlass As Glass) As GrilleBarList

        Dim BarThickness As Single
        Dim bCustomMulling As Boolean
        Dim NewGB As Boolean
        Dim prevgb As GrilleBar
        Dim i As Integer
        Dim x As Integer
        Dim j As Integer
        Dim InGlass As Boolean
        Dim lowerglass As Glass
        Dim XCenter As Single
        Dim checkglass As Glass
        Dim SOEStep As [Step]
        Dim SOEWindow As AWindow
        Dim gb As GrilleBar
        Dim PrevGBList As New GrilleBarList
        Dim nextglass As Glass
        Dim validation As Boolean
        Dim prevglass As Glass
        Dim VertGBList As New GrilleBarList

        If Not grilleEngine Is Nothing Then

            BarThickness = Grilleapp.BarThickness

            If Not IsNothing(grilleEngine.WindowSets) Then
                If grilleEngine.WindowSets(0).CustomMulling Then
                    bCustomMulling = True
                Else
                    bCustomMulling = False
                End If
            End If

            Dim WindowEndX As Single
            Dim WindowStartX As Single
            Dim midpointdlo As Single
            Dim nextwindow As AWindow
            Dim mulllocation As Single

            For Each SOEStep In grilleEngine.Steps

                SOEWindow = SOEStep.window

                If Not SOEWindow.Grillepattern Is Nothing Then

                    For Each prevglass In SOEWindow.glass

                        If prevglass Is oGlass Then
                            Exit For
                        End If

                        WindowStartX = SOEWindow.StartX
                        WindowEndX = WindowStartX + SOEWindow.Width

                        For Each gb In SOEWindow.Grillepattern.GrilleBars

                            If gb.GrilleBarType <> GrilleBarTypes.glassline Then

                                InGlass = True
                                XCenter = gb.DrawStartX + ((gb.DrawEndX - gb.DrawStartX) / 2)
                                ' A bar counts only when its centre point, the midpoint of its X
                                ' and of its Y, lies strictly inside the earlier glass's opening;
                                ' XCenter is reused for the Y midpoint.
                                If Not (XCenter > prevglass.DOStartX And XCenter < prevglass.DOStartX + prevglass.DOWidth) Then
                                    InGlass = False
                                Else
                                    XCenter = gb.DrawStartY + ((gb.DrawEndY - gb.DrawStartY) / 2)
                                    If Not (XCenter > prevglass.DOStartY And XCenter < prevglass.DOStartY + prevglass.DOHeight) Then
                                        InGlass = False
                                    End If
                                End If

                                If InGlass Then
                                    ' A bar counts as vertical when its end Xs differ by less than
                                    ' three quarters of a bar thickness, and it is kept only if
                                    ' its start X lies strictly inside the target opening's width.
                                    If gb.DrawStartX + (3 * BarThickness / 4) > gb.DrawEndX And gb.DrawStartX - (3 * BarThickness / 4) < gb.DrawEndX Then
                                        If oGlass.DOStartX < gb.DrawStartX And oGlass.DOStartX + oGlass.DOWidth > gb.DrawStartX Then

                                            NewGB = False
                                            For Each prevgb In VertGBList
                                                If prevgb.DrawStartX + (3 * BarThickness / 4) > gb.DrawStartX And prevgb.DrawStartX - (3 * BarThickness / 4) < gb.DrawStartX Then
                                                    NewGB = True
                                                    Exit For
                                                End If
                                            Next
                                            If NewGB = False Then
                                                VertGBList.Add(gb)
                                            End If

                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next 'prevglass

                End If

                ' Unlike the horizontal version, the walk ends before the gap pass, so the window
                ' that holds oGlass adds no gap bars.
                If prevglass Is oGlass Then Exit For

                ' Gap bars are looked for only once at least one vertical bar has been brought
                ' through.
                If VertGBList.Count > 0 AndAlso SOEWindow.glass.Count > 1 Then

                    For i = 0 To SOEWindow.glass.Count - 1

                        validation = False
                        For x = i + 1 To SOEWindow.glass.Count - 1

                            validation = False
                            ' A pair is skipped when the two openings overlap in X, or at 607 when
                            ' a glass from the class's glass list lies wholly inside the gap
                            ' between them.
                            If SOEWindow.glass(i).DOStartX + SOEWindow.glass(i).DOWidth < SOEWindow.glass(x).DOStartX Then
                                lowerglass = SOEWindow.glass(i)
                                nextglass = SOEWindow.glass(x)
                            ElseIf SOEWindow.glass(x).DOStartX + SOEWindow.glass(x).DOWidth < SOEWindow.glass(i).DOStartX Then
                                lowerglass = SOEWindow.glass(x)
                                nextglass = SOEWindow.glass(i)
                            Else
                                validation = True
                            End If

                            If validation = False Then
                                For j = 0 To glass.Count - 1
                                    If lowerglass.DOStartX + lowerglass.DOWidth < glass(j).DOStartX And glass(j).DOStartX + glass(j).DOWidth < nextglass.DOStartX Then
                                        validation = True
                                    End If
                                Next
                            End If

                            If validation = False Then

                                midpointdlo = (lowerglass.DOStartX + lowerglass.DOWidth) + ((nextglass.DOStartX - (lowerglass.DOStartX + lowerglass.DOWidth)) / 2)

                                ' A midpoint that lands inside any opening of the same window,
                                ' counting the start and not the end, is rejected, so only real
                                ' gaps produce bars.
                                For Each checkglass In SOEWindow.glass
                                    If midpointdlo >= checkglass.DOStartX And midpointdlo < checkglass.DOStartX + checkglass.DOWidth Then
                                        validation = True
                                    End If
                                Next

                                If Not validation Then
                                    If midpointdlo > oGlass.DOStartX And midpointdlo < oGlass.DOStartX + oGlass.DOWidth Then

                                        NewGB = False
                                        For Each prevgb In VertGBList
                                            If prevgb.DrawStartX + (3 * BarThickness / 4) > midpointdlo And prevgb.DrawStartX - (3 * BarThickness / 4) < midpointdlo Then
                                                NewGB = True
                                                Exit For
                                            End If
                                        Next

                                        If NewGB = False Then
                                            gb = New GrilleBar
                                            gb.DrawStartX = midpointdlo
                                            gb.DrawEndX = midpointdlo
                                            gb.GrilleBarType = GrilleBarTypes.Vertical
                                            VertGBList.Add(gb)
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                End If

            Next

            ' Bars are copied into PrevGBList so that the mull pass deduplicates against every bar
            ' found so far.
            For Each gb In VertGBList
                PrevGBList.Add(gb)
            Next

            If PrevGBList.Count > 0 Then

                ' i indexes the next window in grilleEngine.Windows; the last window has no
                ' successor and adds nothing.
                i = 1

                For Each SOEWindow In grilleEngine.Windows

                    If Not i > grilleEngine.Windows.Count - 1 Then

                        nextwindow = grilleEngine.Windows(i)

                        ' Both blocks compute the same midpoint. When both conditions hold, the
                        ' second finds the first bar inside its band and adds nothing, unless
                        ' BarThickness is 0.
                        If SOEWindow.GridPositions(0).Column + 1 = nextwindow.GridPositions(0).Column Then

                            mulllocation = SOEWindow.StartX + SOEWindow.Width + ((nextwindow.StartX - SOEWindow.StartX - SOEWindow.Width) / 2)

                            If oGlass.DOStartX < mulllocation And oGlass.DOStartX + oGlass.DOWidth > mulllocation Then

                                NewGB = False
                                For Each prevgb In PrevGBList
                                    If prevgb.DrawStartX + (3 * BarThickness / 4) > mulllocation And prevgb.DrawStartX - (3 * BarThickness / 4) < mulllocation Then
                                        NewGB = True
                                        Exit For
                                    End If
                                Next

                                If NewGB = False Then
                                    gb = New GrilleBar
                                    gb.DrawStartX = mulllocation
                                    gb.DrawEndX = mulllocation
                                    gb.GrilleBarType = GrilleBarTypes.Vertical
                                    PrevGBList.Add(gb)
                                End If

                            End If

                        End If

                        If nextwindow.StartX >= SOEWindow.StartX + SOEWindow.Width Then

                            mulllocation = SOEWindow.StartX + SOEWindow.Width + ((nextwindow.StartX - SOEWindow.StartX - SOEWindow.Width) / 2)

                            If oGlass.DOStartX < mulllocation And oGlass.DOStartX + oGlass.DOWidth > mulllocation Then

                                NewGB = False
                                For Each prevgb In PrevGBList
                                    If prevgb.DrawStartX + (3 * BarThickness / 4) > mulllocation And prevgb.DrawStartX - (3 * BarThickness / 4) < mulllocation Then
                                        NewGB = True
                                        Exit For
                                    End If
                                Next

                                If NewGB = False Then
                                    gb = New GrilleBar
                                    gb.DrawStartX = mulllocation
                                    gb.DrawEndX = mulllocation
                                    gb.GrilleBarType = GrilleBarTypes.Vertical
                                    PrevGBList.Add(gb)
                                End If

                            End If

                        End If

                        i += 1
                    End If

                Next

            End If

            ' The adjusted set replaces the list only under
            ' Adjusted_Alignment_For_Non_Symmetrical_Alignment.
            If JoineryI.VerticalAlignment = GP25.VerticalAlignmentOptions.Adjusted_Alignment_For_Non_Symmetrical_Alignment Then
                PrevGBList = GetAdjustedAlignmentPreviousBars(oGlass, PrevGBList, JoineryI)
            End If

        End If

        ' Custom bars are applied last, also to an empty list when grilleEngine is Nothing.
        PrevGBList = GetCustomPreviousBars(oGlass, PrevGBList, JoineryI)
        Return PrevGBList

    End Function

    ''' <summary>
    ''' Returns True only when every bar in a non-empty list keeps the required spacing; an empty
    ''' list returns False because Valid is set only inside the check. The first bar's type decides
    ''' whether positions are read as Y or as X.
    ''' </summary>
    Private Function ValidatePreviousGrilleBars(ByVal oGlass As Glass, ByVal oGBs As GrilleBarList) As Boolean

        Dim DOHeight As Single
        Dim DOLOC As Single
        Dim LOHeight As Single
        Dim DOWidth As Single
        Dim MinDLOOffset As Single
        Dim MinDLOOffset_First As Single
        Dim Valid As Boolean

        If oGBs.Count > 0 Then

            Dim BarThickness As Single
            Dim gbcount As Integer
            Dim gb As GrilleBar
            Dim othergb As GrilleBar
            Dim gbX As Single
            Dim gbY As Single
            Dim numbergb As Integer

            ' With CheckNoMinDistance both offsets stay 0, and the pairwise check can never fail
            ' because an absolute difference is never below 0.
            Select Case (JoineryI.BringThroughValidation)
                Case GP25.BringThroughValidationOptions.CheckNoMinDistance
                Case Else
                    MinDLOOffset = JoineryI.MinDLODistance
                    MinDLOOffset_First = JoineryI.MinDLODistance_First
            End Select

            BarThickness = Grilleapp.BarThickness
            Valid = True

            If oGBs(0).GrilleBarType = GrilleBarTypes.Horizontal Then

                GetDOHeight(oGlass, window, LOHeight, DOHeight, JoineryI)

                For Each gb In oGBs

                    gbY = gb.DrawStartY

                    ' Edge clearance is checked only for rectangular windows. Example: LOHeight 0,
                    ' DOHeight 100, thickness 1, MinDLOOffset_First 5: a bar at 5 clears the
                    ' bottom by 4.5 and fails, a bar at 6 passes, and the highest allowed bar is
                    ' at 94.5.
                    If window.WindowType = WindowTypes.Rectangle Then
                        If gbY - LOHeight - BarThickness * 1 / 2 < MinDLOOffset_First Or Math.Round(LOHeight + DOHeight - gbY - BarThickness * 1 / 2, 5) < Math.Round(MinDLOOffset_First, 5) Then
                            Valid = False
                        End If
                    End If

                    For Each othergb In oGBs
                        ' Bars are compared by reference, so two entries at the same position fail
                        ' against each other whenever MinDLOOffset is above 0.
                        If Not othergb Is gb Then
                            If Abs(gbY - othergb.DrawStartY) < MinDLOOffset Then
                                Valid = False
                                Exit For
                            End If
                        End If
                    Next

                    ' The first failing bar ends the check, and Valid stays False.
                    If Not Valid Then Exit For

                Next

            Else

                ' Vertical bars are checked only for spacing between each other, not for clearance
                ' from the opening's edges.
                GetDOWidth(oGlass, window, DOLOC, DOWidth, JoineryI)

                For Each gb In oGBs

                    gbX = gb.DrawStartX

                    For Each othergb In oGBs
                        If Not othergb Is gb Then
                            If Abs(gbX - othergb.DrawStartX) < MinDLOOffset Then
                                Valid = False
                                Exit For
                            End If
                        End If
                    Next

                    If Not Valid Then Exit For

                Next

                If Valid Then
                    numbergb = oGBs.Count
                    gbcount = numbergb + 1
                End If

            End If

        End If

        Return Valid

    End Function

End Class
