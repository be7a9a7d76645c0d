' Rebuilds a glass's "Vertical Specify", "Lower Vertical Specify" and "Horizontal Specify" answers
' from the grille bars drawn inside its daylight opening. Each answer is expressed in the
' measuring scheme named by the glass's "Custom Specify Type" answer. When bars are brought
' through, it first snapshots the old positive specify values. It then keeps one bar per distinct
' position whose midpoint lies inside the opening, sorts the positions, clears the specify answers
' to -1 and writes new values for the chosen scheme. Those values are rounded to a tolerance, and
' for the continuous schemes any leftover span is pushed onto chosen questions. For ladder joinery
' the new values are compared with the snapshot to mark changed questions, and the joinery start
' point and offsets swapped out at the start are put back last.
Imports System.Math

Partial Public MustInherit Class LadderBasePattern
    Inherits PatternLibrary

    ''' <summary>
    ''' Reads its inputs from oGlass's questions and geometry, the Grillebars list, window,
    ''' Grilleapp and Me.glass(0), and writes its results into oGlass's questions. Every specify
    ''' write uses AnsweredBy.Alignment except the leftover adjustments of the continuous schemes,
    ''' which add to CurrentFloatValue directly.
    ''' </summary>
    Public Overrides Sub SetSpecifyValues(ByVal oGlass As WeltaRia.Glass)
        'This just sets any 'Specify' Questions from the DOs

        Dim barWidth As Single

        Dim q As Integer
        Dim DivisionWidth As Integer
        Dim DivisionHigh As Integer
        Dim NotchWidth As Integer
        Dim vertBarArray() As Single
        Dim horiBarArray() As Single
        Dim lowVertBarArray() As Single
        Dim vertBarCount As Integer
        Dim horiBarCount As Integer
        Dim lowVertBarCount As Integer

        Dim vertBarColl As List(Of Single)
        Dim horiBarColl As List(Of Single)
        Dim horiQuest As Question
        Dim vertQuest As Question
        Dim FloBar As GrilleBar
        Dim FloList As GrilleBarList = New GrilleBarList
        Dim LastStartX As Single
        Dim LastStartY As Single
        Dim LastWidth As Single
        Dim LastHeight As Single

        Dim AllDivisionWidth As Single
        Dim AllDivisionHigh As Single
        Dim NumberDivisionWide As Single
        Dim NumberDivisionHigh As Single

        Dim CustomSpecifyType As String
        Dim strCustomSpecifyDirection As String
        Dim hBarArray() As Single
        Dim vBarArray() As Single
        Dim ii As Integer

        Dim jj As Integer
        Dim ActualBarLocations As Collections.Generic.List(Of LadderBasePattern.BarToThickness)
        Dim ActualVertBarLocations() As Single
        Dim intHBarArrayCount As Integer
        Dim intVBarArrayCount As Integer
        Dim intVLowBarArrayCount As Integer
        Dim intDirection As Integer

        Dim JoineryInfo As LadderBasePattern.JoineryInfoLadder
        Dim dblBarThickness As Single
        Dim dblBarThicknessPrevious As Single

        Dim dblExtraBarThickness As Single
        Dim intBarLocationCount As Integer
        Dim dblBarLocation As Single
        Dim dblPrevBarLocation As Single
        Dim colBarsToThickness As Collections.Generic.List(Of LadderBasePattern.BarToThickness)
        Dim intBarCounter As Integer
        Dim intBarCounterForRange As Integer

        Dim dblPrevBarStartXLocation As Single
        Dim dblPrevBarStartYLocation As Single
        Dim dblPrevBarEndXLocation As Single
        Dim dblPrevBarEndYLocation As Single
        Dim dblTempBarStartXLocation As Single
        Dim dblTempBarStartYLocation As Single
        Dim dblTempBarEndXLocation As Single
        Dim dblTempBarEndYLocation As Single
        Dim dblTempBarPosition As Single
        Dim intPosition As Integer
        Dim dblMidPointX As Single
        Dim dblMidPointY As Single
        Dim intLoop As Integer
        Dim blnAddBar As Boolean

        Dim arrHorizontal() As Single
        Dim arrVertical() As Single
        Dim arrLowerVertical() As Single
        Dim intHorizontalCount As Integer
        Dim intVerticalCount As Integer
        Dim intLowerVerticalCount As Integer
        Dim intLocationCount As Integer
        Dim intPreviousBarLocation As Integer
        Dim intArrayCounter As Integer
        Dim dblPreviousBarLocation As Single
        Dim dblNextBarLocation As Single
        Dim dblBarLocation1 As Single
        Dim dblBarLocation2 As Single
        Dim dblBarThickness2 As Single
        Dim dblBarThickness1 As Single

        Dim barGroupCL As Single
        Dim dblRoundingTolerance As Single
        Dim dblRoundedNumber As Double
        Dim blnRoundValue As Boolean
        Dim blnIsClCoordinates As Boolean
        Dim blnIsClContinuous As Boolean
        Dim blnTrueDaylight As Boolean
        Dim blnVerticalContinuous As Boolean
        Dim blnHorizontalContinuous As Boolean
        Dim dblTempValue As Single
        Dim strTempValue As String
        Dim dblRoundCounter As Single
        Dim sngRoundValue As Single
        Dim intRoundVertQuestCount As Integer
        Dim intVertOsOffset As Integer
        Dim intVerticalArrCounter As Integer
        Dim strPrefix As String
        Dim dblRoundVertLength As Single
        Dim intCapCounter As Integer
        Dim sngCurrentVerticalSpecify As Single
        Dim sngCurrentHorizontalSpecify As Single
        Dim dtWindowStartX As Single
        Dim dtWindowStartY As Single
        Dim dtWindowWidth As Single
        Dim dtWindowHeight As Single
        Dim intRoundHorizQuestCount As Integer
        Dim intHorizOsOffset As Integer
        Dim intHorizontalArrCounter As Integer
        Dim dblRoundHorizLength As Single

        'Specify Alignment for Muntins Change
        Dim GroupCLHorizontal As Single
        Dim GroupCLVertical As Single
        Dim GroupCLLowerVertical As Single
        Dim HorizontalOffset As String
        Dim VerticalOffset As String


        Dim strInsertionDirection As String
        Dim HorizontalArray() As Single
        Dim VerticalArray() As Single
        Dim LowerVerticalArray() As Single
        Dim NaturalSpecifyValues As Boolean
        Dim breached As Boolean

        Dim BarLocationArray() As Single

        Dim HubDim As Single

        Dim ibt As Integer

        ' DivisionWidth and DivisionHigh are passed here first and then reused as the sizes handed
        ' to getBarthickness and GetActualBarThicknessAndLocation below.
        GetDivisionWideHigh(oGlass, DivisionWidth, DivisionHigh, False, 0)

        JoineryInfo = GetJoineryTypeForPatternLadder(oGlass)
        ' The start point and the four offsets are copied before the check below may overwrite
        ' them, so the end of the method can put the original values back on JoineryInfo.
        Dim DSP As BasePatternLibrary.DivisionStartPointEnum = JoineryInfo.DivisionStartPoint
        Dim LSPHeadOffset As Single = JoineryInfo.LightSpeed_HeadOffset
        Dim LSPLeftOffset As Single = JoineryInfo.LightSpeed_LeftOffset
        Dim LSPSillOffset As Single = JoineryInfo.LightSpeed_SillOffset
        Dim LSPRightOffset As Single = JoineryInfo.LightSpeed_RightOffset
        Dim boolResetJoineryOffsets As Boolean = False
        ' When ShouldCustomSpecifyDLOTypesUseTrueDLO holds, the rest of the method measures from
        ' the true daylight opening with zero offsets, and boolResetJoineryOffsets records that
        ' the restore at the end must run.
        If ShouldCustomSpecifyDLOTypesUseTrueDLO(oGlass, JoineryInfo) Then
            JoineryInfo.DivisionStartPoint = BasePatternLibrary.DivisionStartPointEnum.TrueDaylightOpening
            JoineryInfo.LightSpeed_HeadOffset = 0
            JoineryInfo.LightSpeed_LeftOffset = 0
            JoineryInfo.LightSpeed_SillOffset = 0
            JoineryInfo.LightSpeed_RightOffset = 0
            boolResetJoineryOffsets = True
        End If
        ' barWidth serves two purposes: it is the half-window within which two bars count as the
        ' same position, and it is the fixed thickness of lower vertical bars in the daylight
        ' scheme.
        barWidth = Grilleapp.BarThickness

        ' The default tolerance is 1/32 (0.03125), replaced only by a positive
        ' RoundBarLocationsTolerance. Because CInt(0.03125) is 0, the default takes the
        ' RoundNearest branches below, while a tolerance such as 3 would instead be treated as a
        ' count of decimal places.
        dblRoundingTolerance = 1 / 32
        If JoineryInfo.RoundBarLocationsTolerance > 0 Then
            dblRoundingTolerance = JoineryInfo.RoundBarLocationsTolerance
        End If

        'Always get the horizontal and vertical bars otherwise when you turn them on they won't be spaced properly.
        horiBarColl = New List(Of Single)
        ' These lists hold the specify values as they were before this update, for the ladder
        ' comparison near the end; they stay empty when bars are not brought through.
        vertBarColl = New List(Of Single)

        'Initialize boolean for vertical coordinates
        blnVerticalContinuous = False

        'Checks whether the current coordinates should be stored: the question must exist and be answered
        'Yes or Custom Aligned, and it must be visible or all DOs must be the same (for any glass but the first)
        vertQuest = oGlass.Questions("Bring Vertical Bars Through")
        ' AndAlso makes the Nothing check run before any property is read; the inner Or and And
        ' evaluate both sides, but only on a question already known to exist.
        If (Not vertQuest Is Nothing) AndAlso (vertQuest.CurrentStringValue = "Yes" Or vertQuest.CurrentStringValue = "Custom Aligned") AndAlso (vertQuest.Visible Or (JoineryInfo.AllDOsSame And Not (oGlass Is Me.glass(0)))) Then
            blnVerticalContinuous = True
        End If


        blnHorizontalContinuous = False
        horiQuest = oGlass.Questions("Bring Horizontal Bars Through")
        If (Not horiQuest Is Nothing) AndAlso (horiQuest.CurrentStringValue = "Yes" Or horiQuest.CurrentStringValue = "Custom Aligned") AndAlso (horiQuest.Visible Or (JoineryInfo.AllDOsSame And Not (oGlass Is Me.glass(0)))) Then
            blnHorizontalContinuous = True
        End If


        ' The scan walks "Horizontal Specify 1", 2, and so on until a question is missing, keeping
        ' only values above zero, so cleared (-1) or zero answers are left out. List index q lines
        ' up with question q+1 only while no earlier value was skipped.
        If blnHorizontalContinuous Then
            q = 1
            Do While Not oGlass.Questions("Horizontal Specify " & q) Is Nothing
                If oGlass.Questions("Horizontal Specify " & q).CurrentFloatValue > 0 Then
                    horiBarColl.Add(oGlass.Questions("Horizontal Specify " & q).CurrentFloatValue)
                End If
                q += 1
            Loop
        End If

        ' Same snapshot for the vertical specify questions; lower vertical specify values are not
        ' snapshotted.
        If blnVerticalContinuous Then
            q = 1
            Do While Not oGlass.Questions("Vertical Specify " & q) Is Nothing
                If oGlass.Questions("Vertical Specify " & q).CurrentFloatValue > 0 Then
                    vertBarColl.Add(oGlass.Questions("Vertical Specify " & q).CurrentFloatValue)
                End If
                q += 1
            Loop
        End If


        'Find the Vertical and Horizontal Bar Arrays
        If Not oGlass.Questions("Custom Specify Type") Is Nothing Then
            ' Everything up to the ladder check runs only when the glass has a "Custom Specify
            ' Type" question; without it no specify value is recomputed.
            CustomSpecifyType = oGlass.Questions("Custom Specify Type").CurrentStringValue

            If Not oGlass.Questions("Custom Specify Direction") Is Nothing Then
                strCustomSpecifyDirection = oGlass.Questions("Custom Specify Direction").CurrentStringValue

            Else
                ' Without a direction question the direction defaults to bottom to top, except for
                ' the top-to-bottom daylight type. Only the "Bottom to Top" substring is tested
                ' later, so any other text counts as top to bottom.
                strCustomSpecifyDirection = "Left to Right, Bottom to Top"
                If CustomSpecifyType = "Daylight Opening (Left to Right, Top to Bottom)" Then
                    strCustomSpecifyDirection = "Left to Right, Top to Bottom"
                End If

            End If

            blnTrueDaylight = False
            blnRoundValue = False
            ' InStr with CompareMethod.Text ignores case, so any type containing "daylight" sets
            ' blnTrueDaylight, which is passed only to the horizontal thickness lookup.
            If InStr(CustomSpecifyType, "Daylight", CompareMethod.Text) > 0 Then
                blnTrueDaylight = True
            End If
            ' vBarArray and hBarArray are zero-based thickness lists, used by bar order as a
            ' fallback whenever GetActualBarThicknessAndLocation returns Nothing.
            vBarArray = getBarthickness(oGlass, "Vertical", DivisionWidth, False)
            hBarArray = getBarthickness(oGlass, "Horizontal", DivisionHigh, blnTrueDaylight)

            ' Builds FloList, which holds one representative bar per distinct position, kept in
            ' the order Grillebars yields them.
            For Each FloBar In Grillebars

                ibt = FloBar.GrilleBarType

                ' Bars of plain GrilleBar type are skipped. Bars of any other type that pass the
                ' test below are also added, but only HorizontalBar and VerticleBar entries are
                ' used afterwards.
                If Not ibt = WeltaRia.GrilleBarTypes.GrilleBar Then

                    ' The midpoint decides membership; for example, a bar drawn from X 10 to X 30
                    ' has its midpoint at X 20.
                    dblMidPointX = FloBar.DrawStartX + ((FloBar.DrawEndX - FloBar.DrawStartX) / 2)
                    dblMidPointY = FloBar.DrawStartY + ((FloBar.DrawEndY - FloBar.DrawStartY) / 2)

                    ' The strict comparisons exclude a bar whose midpoint lies exactly on an edge
                    ' of the opening.
                    If dblMidPointX > oGlass.DOStartX And dblMidPointX < (oGlass.DOStartX + oGlass.DOWidth) And _
                    dblMidPointY > oGlass.DOStartY And dblMidPointY < (oGlass.DOStartY + oGlass.DOHeight) Then

                        ' A bar counts as a duplicate when an already kept bar of the same type
                        ' starts at nearly the same position, so the segments of one line cut by
                        ' crossing bars collapse to one entry.
                        breached = False
                        For Each FloList2 As GrilleBar In FloList

                            If FloList2.GrilleBarType = FloBar.GrilleBarType Then

                                ' Horizontal duplicates lie strictly within barWidth of each other
                                ' in start Y. With barWidth 0.75, a bar at Y 20.5 matches a kept
                                ' bar at Y 20, because 0.5 is less than 0.75.
                                If (FloBar.GrilleBarType = GrilleBarTypes.HorizontalBar And _
                                (FloBar.DrawStartY + barWidth > FloList2.DrawStartY And FloBar.DrawStartY - barWidth < FloList2.DrawStartY)) Then

                                    breached = True
                                    Exit For

                                End If

                                ' For NewEngland ladders, verticals match only within 1/32 in
                                ' start X; for other ladder types the barWidth window applies.
                                If (FloBar.GrilleBarType = GrilleBarTypes.VerticleBar And _
                                ((JoineryInfo.LadderType = LadderType.NewEngland And (FloBar.DrawStartX + (1 / 32) > FloList2.DrawStartX And FloBar.DrawStartX - (1 / 32) < FloList2.DrawStartX)) Or _
                                (Not JoineryInfo.LadderType = LadderType.NewEngland And (FloBar.DrawStartX + barWidth > FloList2.DrawStartX And FloBar.DrawStartX - barWidth < FloList2.DrawStartX)))) Then

                                    breached = True
                                    Exit For

                                End If

                            End If

                        Next

                        ' The first bar found at a position wins, so the order of Grillebars
                        ' decides whose StartTouch and EndTouch flags are used below.
                        If Not breached Then
                            FloList.Add(FloBar)
                        End If

                    End If
                End If
            Next

            'Now that unnecessary bars are eliminated, we can count the right amount 
            '    and put it into the DO arrays 
            intHorizontalCount = 1
            ' Index 0 of each array is a placeholder holding 0, and real positions go to indices 1
            ' through UBound, which is why the counters start at 1. With no bars, UBound stays 0
            ' and every loop below that starts at 1 does nothing.
            intVerticalCount = 1
            intLowerVerticalCount = 1

            ReDim arrHorizontal(0)
            ReDim arrVertical(0)
            ReDim arrLowerVertical(0)


            ' Copies each kept bar's start coordinate into the matching array: Y for horizontals,
            ' X for verticals.
            For Each FloBar In FloList

                If FloBar.GrilleBarType = GrilleBarTypes.HorizontalBar Then

                    ReDim Preserve arrHorizontal(intHorizontalCount)

                    arrHorizontal(intHorizontalCount) = FloBar.DrawStartY

                    intHorizontalCount += 1

                ElseIf FloBar.GrilleBarType = GrilleBarTypes.VerticleBar Then

                    ' For non-NewEngland ladders every vertical goes to arrVertical. For
                    ' NewEngland, a vertical touching only at its end goes to arrVertical, one
                    ' touching at both ends goes to both arrays, and any other goes only to
                    ' arrLowerVertical.
                    If (JoineryInfo.LadderType = LadderType.NewEngland And ((Not FloBar.StartTouch) And FloBar.EndTouch)) Or Not JoineryInfo.LadderType = LadderType.NewEngland Then

                        ReDim Preserve arrVertical(intVerticalCount)

                        arrVertical(intVerticalCount) = FloBar.DrawStartX

                        intVerticalCount += 1

                    ElseIf JoineryInfo.LadderType = LadderType.NewEngland And (FloBar.StartTouch And FloBar.EndTouch) Then

                        ReDim Preserve arrVertical(intVerticalCount)

                        arrVertical(intVerticalCount) = FloBar.DrawStartX

                        intVerticalCount += 1

                        ReDim Preserve arrLowerVertical(intLowerVerticalCount)

                        arrLowerVertical(intLowerVerticalCount) = FloBar.DrawStartX

                        intLowerVerticalCount += 1

                    Else

                        ReDim Preserve arrLowerVertical(intLowerVerticalCount)

                        arrLowerVertical(intLowerVerticalCount) = FloBar.DrawStartX

                        intLowerVerticalCount += 1

                    End If
                End If
            Next

            ' The sort includes the placeholder at index 0, so the real positions stay in indices
            ' 1 through UBound, in ascending order, only while each of them is greater than zero.
            Array.Sort(arrHorizontal)
            Array.Sort(arrVertical)
            Array.Sort(arrLowerVertical)

            ' The daylight scheme below treats AllDivisionWidth and AllDivisionHigh as the
            ' opening's start, and adds NumberDivisionWide or NumberDivisionHigh to reach its far
            ' edge.
            GetDOWidth(oGlass, window, AllDivisionWidth, NumberDivisionWide, JoineryInfo)
            GetDOHeight(oGlass, window, AllDivisionHigh, NumberDivisionHigh, JoineryInfo)

            ' Every vertical and horizontal specify is set to -1 first, so a question the scheme
            ' below does not rewrite keeps -1. Lower vertical specify questions are not cleared
            ' here.
            q = 1
            Do While Not oGlass.Questions("Vertical Specify " & q) Is Nothing
                oGlass.Questions("Vertical Specify " & q).SetCurrentFloatValueAndAnsweredBy(-1, AnsweredBy.Alignment)
                q = q + 1
            Loop


            q = 1
            Do While Not oGlass.Questions("Horizontal Specify " & q) Is Nothing
                oGlass.Questions("Horizontal Specify " & q).SetCurrentFloatValueAndAnsweredBy(-1, AnsweredBy.Alignment)
                q = q + 1
            Loop


            ' A type matching none of the cases leaves the cleared -1 values, which then still go
            ' through the rounding pass.
            Select Case CustomSpecifyType

                ' Each bar becomes an absolute centreline distance from the window's start, one
                ' question per bar, so a question must exist for each bar or the call on Nothing
                ' fails.
                Case "CL Coordinates from OS Unit"

                    'Need to convert these to the proper axis location

                    'Horizontal
                    For q = 1 To UBound(arrHorizontal)

                        ' Take 3 bars at 10, 20 and 30 in a window with StartY 0 and Height 40.
                        ' Bottom to top gives questions 1 to 3 the values 10, 20 and 30. Otherwise
                        ' the numbering is reversed and each value is measured from the far edge,
                        ' so question 1 gets 40 - 30 = 10 and question 3 gets 30.
                        If InStr(strCustomSpecifyDirection, "Bottom to Top") > 0 Then
                            intPosition = q
                            oGlass.Questions("Horizontal Specify " & intPosition).SetCurrentFloatValueAndAnsweredBy(arrHorizontal(q) - window.StartY, AnsweredBy.Alignment)
                        Else
                            intPosition = UBound(arrHorizontal) + 1 - q
                            oGlass.Questions("Horizontal Specify " & intPosition).SetCurrentFloatValueAndAnsweredBy(window.StartY + window.Height - arrHorizontal(q), AnsweredBy.Alignment)
                        End If

                    Next

                    'Vertical
                    For q = 1 To UBound(arrVertical)

                        ' Verticals are always numbered left to right, starting from the smallest
                        ' X.
                        oGlass.Questions("Vertical Specify " & q).SetCurrentFloatValueAndAnsweredBy(arrVertical(q) - window.StartX, AnsweredBy.Alignment)

                    Next

                    'Lower Vertical
                    For q = 1 To UBound(arrLowerVertical)

                        oGlass.Questions("Lower Vertical Specify " & q).SetCurrentFloatValueAndAnsweredBy(arrLowerVertical(q) - window.StartX, AnsweredBy.Alignment)

                    Next

                ' Same as the unit scheme, but measured from the glass's own start and height
                ' instead of the window's.
                Case "CL Coordinates from OS Glass (Baseline)"

                    'Need to convert these to the proper axis location

                    'Horizontal
                    For q = 1 To UBound(arrHorizontal)

                        If InStr(strCustomSpecifyDirection, "Bottom to Top") > 0 Then
                            intPosition = q
                            oGlass.Questions("Horizontal Specify " & intPosition).SetCurrentFloatValueAndAnsweredBy(arrHorizontal(q) - oGlass.StartY, AnsweredBy.Alignment)

                        Else
                            intPosition = UBound(arrHorizontal) + 1 - q
                            oGlass.Questions("Horizontal Specify " & intPosition).SetCurrentFloatValueAndAnsweredBy(oGlass.StartY + oGlass.Height - arrHorizontal(q), AnsweredBy.Alignment)

                        End If

                    Next

                    'Vertical
                    For q = 1 To UBound(arrVertical)

                        oGlass.Questions("Vertical Specify " & q).SetCurrentFloatValueAndAnsweredBy(arrVertical(q) - oGlass.StartX, AnsweredBy.Alignment)

                    Next

                    'Lower Vertical
                    For q = 1 To UBound(arrLowerVertical)

                        oGlass.Questions("Lower Vertical Specify " & q).SetCurrentFloatValueAndAnsweredBy(arrLowerVertical(q) - oGlass.StartX, AnsweredBy.Alignment)

                    Next


                ' Continuous schemes store gaps rather than positions: N bars fill N+1 questions,
                ' the gap before each bar plus the gap after the last one.
                Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"

                    'set horizontal specifys
                    Select Case CustomSpecifyType

                        Case "CL Coordinates from OS Glass (Continuous)"

                            ' The glass scheme uses the glass's rectangle as the reference, and
                            ' the unit scheme below uses the window's.
                            dtWindowStartX = oGlass.StartX
                            dtWindowStartY = oGlass.StartY
                            dtWindowWidth = oGlass.Width
                            dtWindowHeight = oGlass.Height

                        Case "CL Coordinates from OS Unit (Continuous)"

                            dtWindowStartX = window.StartX
                            dtWindowStartY = window.StartY
                            dtWindowWidth = window.Width
                            dtWindowHeight = window.Height

                    End Select


                    ' Take a reference with StartY 0 and Height 40 and bars at 10 and 25. Bottom
                    ' to top gives questions 1, 2 and 3 the values 10, 15 and 15. Top to bottom
                    ' uses UBound+2-q, so the same gaps land in questions 3, 2 and 1.
                    For q = 1 To UBound(arrHorizontal)

                        If InStr(strCustomSpecifyDirection, "Bottom to Top") > 0 Then
                            intPosition = q
                        Else
                            intPosition = UBound(arrHorizontal) + 2 - q
                        End If

                        If q = 1 Then
                            oGlass.Questions("Horizontal Specify " & intPosition).SetCurrentFloatValueAndAnsweredBy(arrHorizontal(q) - dtWindowStartY, AnsweredBy.Alignment)
                        Else
                            oGlass.Questions("Horizontal Specify " & intPosition).SetCurrentFloatValueAndAnsweredBy(arrHorizontal(q) - LastStartY, AnsweredBy.Alignment)
                        End If

                        ' The closing gap goes one position past the last written one in
                        ' bottom-to-top order, and one position before it otherwise, which is
                        ' question 1.
                        If q = UBound(arrHorizontal) Then
                            If InStr(strCustomSpecifyDirection, "Bottom to Top") > 0 Then
                                oGlass.Questions("Horizontal Specify " & intPosition + 1).SetCurrentFloatValueAndAnsweredBy(dtWindowStartY + dtWindowHeight - arrHorizontal(q), AnsweredBy.Alignment)
                            Else
                                oGlass.Questions("Horizontal Specify " & intPosition - 1).SetCurrentFloatValueAndAnsweredBy(dtWindowStartY + dtWindowHeight - arrHorizontal(q), AnsweredBy.Alignment)
                            End If
                        End If

                        ' LastStartY carries the previous bar's position into the next iteration's
                        ' gap.
                        LastStartY = arrHorizontal(q)

                    Next


                    'set vertical specifys
                    For q = 1 To UBound(arrVertical)

                        ' Verticals are numbered left to right only; the direction answer affects
                        ' horizontals alone.
                        intPosition = q
                        If q = 1 Then
                            oGlass.Questions("Vertical Specify " & intPosition).SetCurrentFloatValueAndAnsweredBy(arrVertical(q) - dtWindowStartX, AnsweredBy.Alignment)
                        Else
                            oGlass.Questions("Vertical Specify " & intPosition).SetCurrentFloatValueAndAnsweredBy(arrVertical(q) - LastStartX, AnsweredBy.Alignment)
                        End If

                        If q = UBound(arrVertical) Then
                            oGlass.Questions("Vertical Specify " & intPosition + 1).SetCurrentFloatValueAndAnsweredBy(dtWindowStartX + dtWindowWidth - arrVertical(q), AnsweredBy.Alignment)
                        End If

                        LastStartX = arrVertical(q)

                    Next


                    'set lower vertical specifys
                    For q = 1 To UBound(arrLowerVertical)

                        ' Lower verticals reuse LastStartX, but the first iteration measures from
                        ' the reference start, so the value left over from the vertical loop is
                        ' never read.
                        intPosition = q
                        If q = 1 Then
                            oGlass.Questions("Lower Vertical Specify " & intPosition).SetCurrentFloatValueAndAnsweredBy(arrLowerVertical(q) - dtWindowStartX, AnsweredBy.Alignment)
                        Else
                            oGlass.Questions("Lower Vertical Specify " & intPosition).SetCurrentFloatValueAndAnsweredBy(arrLowerVertical(q) - LastStartX, AnsweredBy.Alignment)
                        End If

                        If q = UBound(arrLowerVertical) Then
                            oGlass.Questions("Lower Vertical Specify " & intPosition + 1).SetCurrentFloatValueAndAnsweredBy(dtWindowStartX + dtWindowWidth - arrLowerVertical(q), AnsweredBy.Alignment)
                        End If

                        LastStartX = arrLowerVertical(q)

                    Next

                ' The daylight scheme stores clear gaps between bar edges: each centre-to-centre
                ' distance minus half of each bar's thickness, with the first and last gaps
                ' running from the opening edges. With the opening starting at 2 and 30 long, bars
                ' at 12 and 22 that are each 1 thick give 9.5, 9 and 9.5.
                Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"

                    ActualBarLocations = Nothing
                    ' When a list comes back, each bar's thickness is found by exact Single
                    ' equality between BarLocation and the sorted position; if nothing matches,
                    ' the thickness from the previous iteration is kept.
                    ActualBarLocations = GetActualBarThicknessAndLocation(oGlass, JoineryInfo, "Horizontal", DivisionHigh, DivisionHigh - 1, hBarArray, arrHorizontal, False)

                    'Loop through the Horizontals
                    dblBarThickness = 0
                    ' Both thicknesses start at 0, so the first bar has no previous thickness to
                    ' subtract.
                    dblBarThicknessPrevious = 0

                    For q = 1 To UBound(arrHorizontal)

                        If InStr(strCustomSpecifyDirection, "Bottom to Top") > 0 Then
                            intPosition = q
                        Else
                            ' Top-to-bottom numbering runs from UBound+1 down to 2, leaving
                            ' question 1 for the closing gap written below.
                            intPosition = UBound(arrHorizontal) + 2 - q
                        End If

                        If Not ActualBarLocations Is Nothing Then
                            For intBarLocationCount = 0 To ActualBarLocations.Count - 1
                                If ActualBarLocations(intBarLocationCount).BarLocation = arrHorizontal(q) Then
                                    dblBarThickness = ActualBarLocations(intBarLocationCount).BarThickness

                                    ' The previous thickness is taken from the list entry just
                                    ' before the match, so the list's order, not the sorted
                                    ' array's, decides the neighbour.
                                    If intBarLocationCount >= 1 Then
                                        dblBarThicknessPrevious = ActualBarLocations(intBarLocationCount - 1).BarThickness
                                    End If

                                    Exit For
                                End If
                            Next
                        Else

                            ' The fallback arrays are zero-based while the positions are
                            ' one-based, hence q - 1 for this bar and q - 2 for the one before.
                            dblBarThickness = hBarArray(q - 1)

                            If q > 1 Then
                                dblBarThicknessPrevious = hBarArray(q - 2)
                            End If

                        End If

                        ' At q = 1 the gap is measured from AllDivisionHigh; the later branches
                        ' share one formula measuring from the previous bar's centre. A single bar
                        ' takes only the first branch and then also gets its closing gap below.
                        If q = 1 Then

                            oGlass.Questions("Horizontal Specify " & intPosition).SetCurrentFloatValueAndAnsweredBy(arrHorizontal(q) - AllDivisionHigh - (dblBarThickness / 2), AnsweredBy.Alignment)

                        ElseIf q = UBound(arrHorizontal) Then

                            oGlass.Questions("Horizontal Specify " & intPosition).SetCurrentFloatValueAndAnsweredBy(arrHorizontal(q) - dblPrevBarLocation - (dblBarThickness / 2) - (dblBarThicknessPrevious / 2), AnsweredBy.Alignment)

                        Else

                            oGlass.Questions("Horizontal Specify " & intPosition).SetCurrentFloatValueAndAnsweredBy(arrHorizontal(q) - dblPrevBarLocation - (dblBarThickness / 2) - (dblBarThicknessPrevious / 2), AnsweredBy.Alignment)

                        End If

                        ' The closing gap runs from the last bar's far edge to AllDivisionHigh +
                        ' NumberDivisionHigh.
                        If q = UBound(arrHorizontal) Then
                            If InStr(strCustomSpecifyDirection, "Bottom to Top") > 0 Then
                                oGlass.Questions("Horizontal Specify " & intPosition + 1).SetCurrentFloatValueAndAnsweredBy(AllDivisionHigh + NumberDivisionHigh - arrHorizontal(q) - (dblBarThickness / 2), AnsweredBy.Alignment)
                            Else
                                oGlass.Questions("Horizontal Specify " & intPosition - 1).SetCurrentFloatValueAndAnsweredBy(AllDivisionHigh + NumberDivisionHigh - arrHorizontal(q) - (dblBarThickness / 2), AnsweredBy.Alignment)
                            End If
                        End If

                        dblPrevBarLocation = arrHorizontal(q)

                    Next


                    'Vertical Divisions
                    ActualBarLocations = GetActualBarThicknessAndLocation(oGlass, JoineryInfo, "Vertical", DivisionWidth, DivisionWidth - 1, vBarArray, arrVertical, False)

                    'Loop through the Verticals
                    For q = 1 To UBound(arrVertical)

                        If Not ActualBarLocations Is Nothing Then
                            For intBarLocationCount = 0 To ActualBarLocations.Count - 1
                                If ActualBarLocations(intBarLocationCount).BarLocation = arrVertical(q) Then
                                    dblBarThickness = ActualBarLocations(intBarLocationCount).BarThickness

                                    If intBarLocationCount >= 1 Then
                                        dblBarThicknessPrevious = ActualBarLocations(intBarLocationCount - 1).BarThickness
                                    End If

                                    Exit For
                                End If
                            Next
                        Else

                            dblBarThickness = vBarArray(q - 1)

                            If q > 1 Then
                                dblBarThicknessPrevious = vBarArray(q - 2)
                            End If

                        End If


                        ' dblPrevBarStartXLocation plays the role that dblPrevBarLocation had for
                        ' horizontals.
                        intPosition = q
                        If q = 1 Then

                            oGlass.Questions("Vertical Specify " & intPosition).SetCurrentFloatValueAndAnsweredBy(arrVertical(q) - AllDivisionWidth - (dblBarThickness / 2), AnsweredBy.Alignment)

                        Else

                            oGlass.Questions("Vertical Specify " & intPosition).SetCurrentFloatValueAndAnsweredBy(arrVertical(q) - dblPrevBarStartXLocation - (dblBarThickness / 2) - (dblBarThicknessPrevious / 2), AnsweredBy.Alignment)

                        End If

                        If q = UBound(arrVertical) Then

                            ' The closing vertical gap runs from the last bar's far edge to
                            ' AllDivisionWidth + NumberDivisionWide.
                            oGlass.Questions("Vertical Specify " & intPosition + 1).SetCurrentFloatValueAndAnsweredBy(AllDivisionWidth + NumberDivisionWide - arrVertical(q) - (dblBarThickness / 2), AnsweredBy.Alignment)

                        End If

                        dblPrevBarStartXLocation = arrVertical(q)

                    Next

                    'Lower Verticals

                    For q = 1 To UBound(arrLowerVertical)

                        ' Lower verticals skip the thickness lookup and use barWidth for every
                        ' bar, so a middle gap subtracts one full barWidth (two halves). With
                        ' barWidth 0.75 and bars at 10 and 20, the gap is 20 - 10 - 0.75 = 9.25.
                        intPosition = q
                        If q = 1 Then

                            oGlass.Questions("Lower Vertical Specify " & intPosition).SetCurrentFloatValueAndAnsweredBy(arrLowerVertical(q) - AllDivisionWidth - (barWidth / 2), AnsweredBy.Alignment)

                        Else

                            oGlass.Questions("Lower Vertical Specify " & intPosition).SetCurrentFloatValueAndAnsweredBy(arrLowerVertical(q) - dblPrevBarStartXLocation - barWidth, AnsweredBy.Alignment)

                        End If

                        If q = UBound(arrLowerVertical) Then

                            oGlass.Questions("Lower Vertical Specify " & intPosition + 1).SetCurrentFloatValueAndAnsweredBy(AllDivisionWidth + NumberDivisionWide - arrLowerVertical(q) - (barWidth / 2), AnsweredBy.Alignment)

                        End If

                        dblPrevBarStartXLocation = arrLowerVertical(q)

                    Next

                ' Both schemes pair bars from the outside in, the q-th from the left with the q-th
                ' from the right, and store the span between each pair. Hub(s) Width keeps
                ' dblExtraBarThickness at 0, so its spans run centre to centre. Outside to Outside
                ' adds half of each bar's thickness to reach the outer edges.
                Case "Hub(s) Width", "Outside to Outside"

                    dblExtraBarThickness = 0
                    ActualBarLocations = Nothing
                    dblBarThickness1 = 0
                    dblBarThickness2 = 0

                    If CustomSpecifyType = "Outside to Outside" Then
                        'Get vertical bar locations and sizes to place bars based of cl coordinates versus the mic measuring tape. 
                        ActualBarLocations = GetActualBarThicknessAndLocation(oGlass, JoineryInfo, "Vertical", DivisionWidth, DivisionWidth - 1, vBarArray, arrVertical, False)
                    End If

                    If UBound(arrVertical) >= 1 Then

                        'Round top bars first 
                        If UBound(arrVertical) / 2 = CInt(UBound(arrVertical) / 2) Then
                            intLocationCount = CInt(UBound(arrVertical) / 2)
                        Else
                            intLocationCount = CInt((UBound(arrVertical) - 1) / 2)
                        End If

                        dblBarLocation1 = 0
                        dblBarLocation2 = 0

                        For q = 1 To intLocationCount

                            'STORE THE 2 BARS INTO VARIABLES, WHICH ARE THEN USED TO CALCULATE THE DISTANCE BETWEEN THEM
                            'These 2 variables should be equal (assuming two bars to each other and each side of centerline line
                            dblBarLocation2 = arrVertical(UBound(arrVertical) - (q - 1))
                            'these 2 should be equal only when there is an instance of having 3 bars
                            dblBarLocation1 = arrVertical(q)

                            If CustomSpecifyType = "Outside to Outside" Then

                                If Not ActualBarLocations Is Nothing Then
                                    For intBarLocationCount = 0 To ActualBarLocations.Count - 1
                                        ' The scan has no Exit For, so when several entries share
                                        ' a location the last one wins.
                                        If ActualBarLocations(intBarLocationCount).BarLocation = dblBarLocation1 Then
                                            dblBarThickness1 = ActualBarLocations(intBarLocationCount).BarThickness
                                        End If
                                        If ActualBarLocations(intBarLocationCount).BarLocation = dblBarLocation2 Then
                                            dblBarThickness2 = ActualBarLocations(intBarLocationCount).BarThickness
                                        End If
                                    Next

                                Else
                                    ' The fallback mirrors indices in the zero-based array: with 5
                                    ' verticals and q = 1 it reads entries 0 and 4.
                                    dblBarThickness1 = vBarArray(q - 1)

                                    dblBarThickness2 = vBarArray(UBound(arrVertical) - q)

                                End If

                                dblExtraBarThickness = dblBarThickness1 / 2 + dblBarThickness2 / 2


                            End If

                            ' Questions are numbered from the innermost pair outward. Verticals at
                            ' 10, 20, 30, 40 and 50 give question 2 = 50 - 10 = 40 and question 1
                            ' = 40 - 20 = 20 for Hub(s) Width, or 41 and 21 for Outside to Outside
                            ' with bars 1 thick.
                            oGlass.Questions("Vertical Specify " & intLocationCount - (q - 1)).SetCurrentFloatValueAndAnsweredBy(dblBarLocation2 - dblBarLocation1 + dblExtraBarThickness, AnsweredBy.Alignment)

                        Next

                    End If

                    If UBound(arrHorizontal) >= 1 Then
                        ' Unlike the vertical lookup, this one runs for both schemes, though only
                        ' Outside to Outside reads its result.
                        ActualBarLocations = GetActualBarThicknessAndLocation(oGlass, JoineryInfo, "Horizontal", DivisionHigh, DivisionHigh - 1, hBarArray, arrHorizontal, False)
                        'Get horizontal bar locations and sizes to place bars based of cl coordinates versus the mic measuring tape.
                        If UBound(arrHorizontal) / 2 = CInt(UBound(arrHorizontal) / 2) Then
                            intLocationCount = CInt(UBound(arrHorizontal) / 2)
                        Else
                            intLocationCount = CInt((UBound(arrHorizontal) - 1) / 2)
                        End If

                        dblNextBarLocation = 0
                        dblPreviousBarLocation = 0

                        For q = 1 To intLocationCount

                            'STORE THE 2 BARS INTO VARIABLES, WHICH ARE THEN USED TO CALCULATE THE DISTANCE BETWEEN THEM
                            'These 2 variables should be equal (assuming two bars to each other and each side of centerline line
                            dblNextBarLocation = arrHorizontal(UBound(arrHorizontal) - (q - 1))
                            'these 2 should be equal only when there is an instance of having 3 bars
                            dblPreviousBarLocation = arrHorizontal(q)

                            If CustomSpecifyType = "Outside to Outside" Then

                                If Not ActualBarLocations Is Nothing Then
                                    For intBarLocationCount = 0 To ActualBarLocations.Count - 1
                                        If ActualBarLocations(intBarLocationCount).BarLocation = dblNextBarLocation Then
                                            dblBarThickness1 = ActualBarLocations(intBarLocationCount).BarThickness
                                        End If
                                        If ActualBarLocations(intBarLocationCount).BarLocation = dblPreviousBarLocation Then
                                            dblBarThickness2 = ActualBarLocations(intBarLocationCount).BarThickness
                                        End If
                                    Next

                                Else
                                    dblBarThickness1 = hBarArray(q - 1)

                                    dblBarThickness2 = hBarArray(UBound(arrHorizontal) - q)

                                End If

                                dblExtraBarThickness = dblBarThickness1 / 2 + dblBarThickness2 / 2

                            End If


                            ' Horizontal pairs are also numbered from the innermost outward,
                            ' regardless of the direction answer.
                            oGlass.Questions("Horizontal Specify " & intLocationCount - (q - 1)).SetCurrentFloatValueAndAnsweredBy(dblNextBarLocation - dblPreviousBarLocation + dblExtraBarThickness, AnsweredBy.Alignment)

                        Next
                    End If

            End Select


            ' The rounding phase runs for every scheme. dblTempValue accumulates the rounded
            ' values so the continuous schemes can spread whatever is left of the full span.
            dblTempValue = 0

            ' Glass-based X rounding skips the rounding of verticals, but it is abandoned as soon
            ' as any vertical or lower vertical question is marked changed; the flag is then
            ' cleared on JoineryInfo so rounding applies.
            If JoineryInfo.RoundBarXLocationsfromGlass Then

                ' the problem is we canot have both, these is not accomodated for the general pattern insertion

                q = 1
                Do While Not oGlass.Questions("Vertical Changed " & q) Is Nothing

                    If oGlass.Questions("Vertical Changed " & q).CurrentStringValue = "True" Then

                        JoineryInfo.RoundBarXLocationsfromGlass = False

                        Exit Do

                    End If

                    q = q + 1

                Loop

                If JoineryInfo.RoundBarXLocationsfromGlass Then

                    q = 1
                    Do While Not oGlass.Questions("Lower Vertical Changed " & q) Is Nothing

                        If oGlass.Questions("Lower Vertical Changed " & q).CurrentStringValue = "True" Then

                            JoineryInfo.RoundBarXLocationsfromGlass = False

                            Exit Do

                        End If

                        q = q + 1

                    Loop

                End If

            End If

            ' The first pass handles "Vertical ..." questions and the second "Lower Vertical ...",
            ' with the same rules and a fresh sum each time.
            For intLoop = 0 To 1

                If intLoop = 0 Then
                    strPrefix = ""
                Else
                    strPrefix = "Lower "
                End If

                dblTempValue = 0
                'Round Vertical bars up to designer tolerance
                If Not JoineryInfo.RoundBarXLocationsfromGlass Then
                    'Begin Rounding Verticals
                    q = 1
                    Do While Not oGlass.Questions(strPrefix & "Vertical Specify " & q) Is Nothing

                        If Not oGlass.Questions(strPrefix & "Vertical Specify " & q) Is Nothing Then
                            ' Hidden questions are neither rounded nor added to the sum.
                            If oGlass.Questions(strPrefix & "Vertical Specify " & q).Visible Then

                                ' CInt of the tolerance is positive only above 0.5, and then it is
                                ' taken as a number of decimal places. The value is rounded to one
                                ' more place, converted to text and cut that many digits past the
                                ' point; a value whose text has no "." is left alone.
                                If CInt(dblRoundingTolerance) > 0 Then
                                    'Round numbers to the designer's preference (74.13145 becomes 74.131)
                                    If InStr(oGlass.Questions(strPrefix & "Vertical Specify " & q).CurrentFloatValue, ".") > 0 Then

                                        ' create temp string based of the current vertical specify
                                        strTempValue = CDbl(oGlass.Questions(strPrefix & "Vertical Specify " & q).CurrentFloatValue)

                                        'store the rounded value into the temp string above.
                                        strTempValue = Round(CSng(strTempValue), CInt(dblRoundingTolerance) + 1)

                                        ' based of the temp string and the rounding tolerance, get a string value from it.
                                        If InStr(strTempValue, ".") > 0 Then
                                            oGlass.Questions(strPrefix & "Vertical Specify " & q).SetCurrentFloatValueAndAnsweredBy(CSng(Mid(strTempValue, 1, InStr(strTempValue, ".") + CInt(dblRoundingTolerance))), AnsweredBy.Alignment)
                                        Else
                                            oGlass.Questions(strPrefix & "Vertical Specify " & q).SetCurrentFloatValueAndAnsweredBy(CSng(strTempValue), AnsweredBy.Alignment)
                                        End If


                                    End If


                                    ' The sum includes the value whether or not the rounding above
                                    ' changed it.
                                    dblTempValue = dblTempValue + oGlass.Questions(strPrefix & "Vertical Specify " & q).CurrentFloatValue
                                Else
                                    ' Mode 0 rounds every visible value to the nearest tolerance
                                    ' step. Mode 1 rounds only where the matching "Vertical
                                    ' Changed" answer reads "False" in any letter case, so
                                    ' user-changed values are summed untouched, and the matching
                                    ' Changed question must exist. Any other mode neither rounds
                                    ' nor sums.
                                    If JoineryInfo.CustomSpecifyRounding = 0 Then
                                        'Round numbers like changed questions
                                        oGlass.Questions(strPrefix & "Vertical Specify " & q).SetCurrentFloatValueAndAnsweredBy(RoundNearest(oGlass.Questions(strPrefix & "Vertical Specify " & q).CurrentFloatValue, dblRoundingTolerance), AnsweredBy.Alignment)
                                        dblTempValue = dblTempValue + oGlass.Questions(strPrefix & "Vertical Specify " & q).CurrentFloatValue
                                    ElseIf JoineryInfo.CustomSpecifyRounding = 1 Then
                                        'May 14, 2009 for CW Bottom, we cannot zero out the lower questions if one of the vertical specifys were changed. This may have
                                        'broken something else and adding additional logic may be required. We no longer want to alter user input in these cases
                                        If UCase(oGlass.Questions(strPrefix & "Vertical Changed " & q).CurrentStringValue) = UCase("False") Then
                                            oGlass.Questions(strPrefix & "Vertical Specify " & q).SetCurrentFloatValueAndAnsweredBy(RoundNearest(oGlass.Questions(strPrefix & "Vertical Specify " & q).CurrentFloatValue, dblRoundingTolerance), AnsweredBy.Alignment)
                                        End If
                                        dblTempValue = dblTempValue + oGlass.Questions(strPrefix & "Vertical Specify " & q).CurrentFloatValue
                                    End If

                                End If
                            End If
                        End If

                        q = q + 1
                    Loop

                End If

                ' The leftover step runs only when the tolerance is not treated as decimal places,
                ' and only for the continuous schemes, whose gaps should add up to the reference
                ' width.
                If CInt(dblRoundingTolerance) = 0 Then

                    Select Case CustomSpecifyType

                        Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"

                            ' The sum of rounded visible gaps becomes the reference width minus
                            ' that sum, i.e. the leftover, which may be negative. A zero sum, as
                            ' when rounding was skipped, leaves every value untouched. Lower
                            ' verticals use the same width.
                            If dblTempValue > 0 Then

                                Select Case CustomSpecifyType

                                    Case "CL Coordinates from OS Glass (Continuous)"

                                        dblTempValue = oGlass.Width - dblTempValue


                                    Case "CL Coordinates from OS Unit (Continuous)"

                                        dblTempValue = window.Width - dblTempValue

                                End Select

                                ' The number of gap questions is the "Number Wide" answer, plus
                                ' one when NumberWideReference is 1.
                                If JoineryInfo.NumberWideReference = 1 Then

                                    intRoundVertQuestCount = oGlass.Questions("Number Wide").CurrentFloatValue + 1

                                Else

                                    intRoundVertQuestCount = oGlass.Questions("Number Wide").CurrentFloatValue

                                End If

                                ' When both end gaps were changed and the mode is not 0, the
                                ' leftover is shared equally among the unchanged questions from 1
                                ' to the count. A leftover of 0.06 with three unchanged questions
                                ' adds 0.02 to each; if every question is changed, nothing is
                                ' added.
                                If (oGlass.Questions(strPrefix & "Vertical Changed 1").CurrentStringValue = "True" And oGlass.Questions(strPrefix & "Vertical Changed " & intRoundVertQuestCount).CurrentStringValue = "True") And JoineryInfo.CustomSpecifyRounding <> 0 Then

                                    'if roundnearest is off then leave first and last spec
                                    intCapCounter = 0
                                    For q = 1 To intRoundVertQuestCount

                                        If oGlass.Questions(strPrefix & "Vertical Changed " & q).CurrentStringValue <> "True" Then

                                            intCapCounter = intCapCounter + 1

                                        End If

                                    Next

                                    If intCapCounter > 0 Then

                                        dblTempValue = dblTempValue / intCapCounter

                                        For q = 1 To intRoundVertQuestCount

                                            If oGlass.Questions(strPrefix & "Vertical Changed " & q).CurrentStringValue <> "True" Then

                                                oGlass.Questions(strPrefix & "Vertical Specify " & q).CurrentFloatValue += dblTempValue

                                            End If

                                        Next

                                    End If

                                ElseIf (oGlass.Questions(strPrefix & "Vertical Changed 1").CurrentStringValue = "True" Or oGlass.Questions(strPrefix & "Vertical Changed " & intRoundVertQuestCount).CurrentStringValue = "True") And JoineryInfo.CustomSpecifyRounding <> 0 Then

                                    'if roundnearest is on then only add the value of the swinging cap
                                    If oGlass.Questions(strPrefix & "Vertical Changed 1").CurrentStringValue = "True" Then

                                        ' When exactly one end was changed, the whole leftover
                                        ' goes to the opposite end question.
                                        oGlass.Questions(strPrefix & "Vertical Specify " & intRoundVertQuestCount).CurrentFloatValue += dblTempValue

                                    Else

                                        oGlass.Questions(strPrefix & "Vertical Specify 1").CurrentFloatValue += dblTempValue

                                    End If

                                Else

                                    ' Otherwise the leftover is split evenly between the first and
                                    ' last questions; for example, 0.05 adds 0.025 to each.
                                    oGlass.Questions(strPrefix & "Vertical Specify 1").CurrentFloatValue += dblTempValue / 2
                                    oGlass.Questions(strPrefix & "Vertical Specify " & intRoundVertQuestCount).CurrentFloatValue += dblTempValue / 2

                                End If

                            End If

                    End Select

                End If
            Next

            ' Horizontals get the same treatment in a single pass, since there is no lower set.
            dblTempValue = 0

            'Round Horizontal bars up to designer tolerance
            If JoineryInfo.RoundBarYLocationsfromGlass Then
                ' Only "Horizontal Changed" answers can switch off glass-based Y rounding.
                q = 1
                Do While Not oGlass.Questions("Horizontal Changed " & q) Is Nothing
                    If oGlass.Questions("Horizontal Changed " & q).CurrentStringValue = "True" Then
                        JoineryInfo.RoundBarYLocationsfromGlass = False
                        Exit Do
                    End If
                    q = q + 1
                Loop
            End If

            If Not JoineryInfo.RoundBarYLocationsfromGlass Then
                'Begin Rounding Horizontals 
                q = 1
                Do While Not oGlass.Questions("Horizontal Specify " & q) Is Nothing
                    If Not oGlass.Questions("Horizontal Specify " & q) Is Nothing Then
                        If oGlass.Questions("Horizontal Specify " & q).Visible Then
                            If CInt(dblRoundingTolerance) > 0 Then
                                'Round numbers to the designer's preference (74.13145 becomes 74.131
                                If InStr(oGlass.Questions("Horizontal Specify " & q).CurrentFloatValue, ".") > 0 Then

                                    strTempValue = CDbl(oGlass.Questions("Horizontal Specify " & q).CurrentFloatValue)

                                    strTempValue = Round(CSng(strTempValue), CInt(dblRoundingTolerance) + 1)


                                    If InStr(strTempValue, ".") > 0 Then
                                        oGlass.Questions("Horizontal Specify " & q).SetCurrentFloatValueAndAnsweredBy(CSng(Mid(strTempValue, 1, InStr(strTempValue, ".") + CInt(dblRoundingTolerance))), AnsweredBy.Alignment)
                                    Else
                                        oGlass.Questions("Horizontal Specify " & q).SetCurrentFloatValueAndAnsweredBy(CSng(strTempValue), AnsweredBy.Alignment)
                                    End If

                                End If

                                dblTempValue = dblTempValue + oGlass.Questions("Horizontal Specify " & q).CurrentFloatValue
                            Else
                                ' Same mode rules as for verticals, keyed on the "Horizontal
                                ' Changed" answer with the same number.
                                If JoineryInfo.CustomSpecifyRounding = 0 Then
                                    'Round numbers like changed questions
                                    oGlass.Questions("Horizontal Specify " & q).SetCurrentFloatValueAndAnsweredBy(RoundNearest(oGlass.Questions("Horizontal Specify " & q).CurrentFloatValue, dblRoundingTolerance), AnsweredBy.Alignment)
                                    dblTempValue = dblTempValue + oGlass.Questions("Horizontal Specify " & q).CurrentFloatValue
                                ElseIf JoineryInfo.CustomSpecifyRounding = 1 Then
                                    'May 14, 2009 for CW Bottom, we cannot zero out the lower questions if one of the vertical specifys were changed. This may have
                                    'broken something else and adding additional logic may be required. We no longer want to alter user input in these cases
                                    If UCase(oGlass.Questions("Horizontal Changed " & q).CurrentStringValue) = UCase("False") Then
                                        oGlass.Questions("Horizontal Specify " & q).SetCurrentFloatValueAndAnsweredBy(RoundNearest(oGlass.Questions("Horizontal Specify " & q).CurrentFloatValue, dblRoundingTolerance), AnsweredBy.Alignment)
                                    End If
                                    dblTempValue = dblTempValue + oGlass.Questions("Horizontal Specify " & q).CurrentFloatValue
                                End If
                            End If
                        End If
                    End If
                    q = q + 1
                Loop
            End If

            ' As for verticals, this runs only when CInt of the tolerance is 0 and only for the
            ' continuous schemes.
            If CInt(dblRoundingTolerance) = 0 Then
                Select Case CustomSpecifyType
                    Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                        If dblTempValue > 0 Then
                            Select Case CustomSpecifyType
                                Case "CL Coordinates from OS Glass (Continuous)"
                                    dblTempValue = oGlass.Height - dblTempValue
                                Case "CL Coordinates from OS Unit (Continuous)"
                                    dblTempValue = window.Height - dblTempValue
                            End Select

                            ' The count comes from "Number High" and adds one when
                            ' WideHighReference, not NumberWideReference, is 1;
                            ' intRoundVertQuestCount is reused to hold it.
                            If JoineryInfo.WideHighReference = 1 Then
                                intRoundVertQuestCount = oGlass.Questions("Number High").CurrentFloatValue + 1
                            Else
                                intRoundVertQuestCount = oGlass.Questions("Number High").CurrentFloatValue
                            End If

                            ' Same three-way distribution as for verticals: the leftover is shared
                            ' among unchanged questions, given to the unchanged end, or split
                            ' between both ends.
                            If (oGlass.Questions("Horizontal Changed 1").CurrentStringValue = "True" And oGlass.Questions("Horizontal Changed " & intRoundVertQuestCount).CurrentStringValue = "True") And JoineryInfo.CustomSpecifyRounding <> 0 Then
                                'if roundnearest is off then leave first and last spec
                                intCapCounter = 0
                                For q = 1 To intRoundVertQuestCount
                                    If oGlass.Questions("Horizontal Changed " & q).CurrentStringValue <> "True" Then
                                        intCapCounter = intCapCounter + 1
                                    End If
                                Next
                                If intCapCounter > 0 Then
                                    dblTempValue = dblTempValue / intCapCounter
                                    For q = 1 To intRoundVertQuestCount
                                        If oGlass.Questions("Horizontal Changed " & q).CurrentStringValue <> "True" Then
                                            oGlass.Questions("Horizontal Specify " & q).CurrentFloatValue += dblTempValue
                                        End If
                                    Next
                                End If
                            ElseIf (oGlass.Questions("Horizontal Changed 1").CurrentStringValue = "True" Or oGlass.Questions("Horizontal Changed " & intRoundVertQuestCount).CurrentStringValue = "True") And JoineryInfo.CustomSpecifyRounding <> 0 Then
                                'if roundnearest is on then only add the value of the swinging cap
                                If oGlass.Questions("Horizontal Changed 1").CurrentStringValue = "True" Then
                                    oGlass.Questions("Horizontal Specify " & intRoundVertQuestCount).CurrentFloatValue += dblTempValue
                                Else
                                    oGlass.Questions("Horizontal Specify 1").CurrentFloatValue += dblTempValue
                                End If
                            Else
                                oGlass.Questions("Horizontal Specify 1").CurrentFloatValue += dblTempValue / 2
                                oGlass.Questions("Horizontal Specify " & intRoundVertQuestCount).CurrentFloatValue += dblTempValue / 2
                            End If
                        End If
                End Select
            End If

        End If

        ' Only LadderType.Ladder marks changed questions; other ladder types keep whatever Changed
        ' answers they already had.
        Select Case JoineryInfo.LadderType

            'Ladder is now a custom specify layout.  This means that the user can specify any question directly
            Case LadderType.Ladder

                If blnHorizontalContinuous Then
                    q = 1
                    ' A new specify that differs from its snapshot by at least 1/128 (0.0078125)
                    ' sets the "Horizontal Changed" answer with the same number to "True". For
                    ' example, 10 against 10.005 differs by 0.005 and is not marked. Marks are
                    ' only set here, never cleared.
                    For q = 0 To horiBarColl.Count - 1
                        horiQuest = oGlass.Questions("Horizontal Specify " & q + 1)
                        If Not horiQuest Is Nothing Then
                            If System.Math.Abs(horiQuest.CurrentFloatValue - horiBarColl(q)) >= 1 / 128 Then
                                horiQuest = oGlass.Questions("Horizontal Changed " & q + 1)
                                If Not horiQuest Is Nothing Then
                                    horiQuest.SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.Alignment)
                                End If
                            End If
                        End If
                    Next q
                End If

                If blnVerticalContinuous Then

                    q = 1
                    ' Same comparison for the vertical snapshot, marking "Vertical Changed".
                    For q = 0 To vertBarColl.Count - 1
                        vertQuest = oGlass.Questions("Vertical Specify " & q + 1)
                        If Not vertQuest Is Nothing Then
                            If System.Math.Abs(vertQuest.CurrentFloatValue - vertBarColl(q)) >= 1 / 128 Then
                                vertQuest = oGlass.Questions("Vertical Changed " & q + 1)
                                If Not vertQuest Is Nothing Then
                                    vertQuest.SetCurrentStringValueAndAnsweredBy("True", AnsweredBy.Alignment)
                                End If
                            End If
                        End If
                    Next q
                End If

        End Select

        ' Puts back the start point and offsets saved at the start, undoing the switch to the true
        ' daylight opening.
        If boolResetJoineryOffsets Then
            JoineryInfo.DivisionStartPoint = DSP
            JoineryInfo.LightSpeed_HeadOffset = LSPHeadOffset
            JoineryInfo.LightSpeed_LeftOffset = LSPLeftOffset
            JoineryInfo.LightSpeed_SillOffset = LSPSillOffset
            JoineryInfo.LightSpeed_RightOffset = LSPRightOffset
        End If

    End Sub

End Class
