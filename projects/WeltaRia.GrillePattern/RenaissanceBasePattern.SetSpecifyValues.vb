' Fills the glass's numbered "Vertical Specify" and "Horizontal Specify" answers from the grille
' bars already drawn, so the specify questions match the current bar layout. The joinery defaults
' are read first and may be switched to glass-based zero offsets for the run; they are put back at
' the end. The shared GrilleBars list is then filtered to one bar per position inside the daylight
' opening. Bar X and Y positions are sorted and turned into distances according to the upper and
' lower specify types and the specify direction. The answers are then rounded and, for continuous
' types, topped up so they add up to the glass or unit size.
Imports WeltaRia
Imports ZALDETIA.Gateway
Imports ZALDETIA.LoadData

Partial Public MustInherit Class RenaissanceBasePattern
    Inherits PatternLibrary

#Region " Public Methods - SetSpecifyValues "

    ''' <summary>
    ''' Writes answers only when a "Custom Specify Type" question exists; with no such question,
    ''' only the default swap and restore of the division start point and offsets happen.
    ''' </summary>
    Public Overrides Sub SetSpecifyValues(ByVal oGlass As WeltaRia.Glass)

        Dim iSpecifyCount As Integer
        Dim iNumWide As Integer
        Dim gbarthick As Single
        Dim myBars As New GrilleBarList
        Dim myquestion As Question
        Dim DivisionStartPoint As DivisionStartPointEnum
        Dim HeadOffset As Single, LeftOffset As Single, SillOffset As Single, RightOffset As Single
        Dim CustomSpecifyType As String = Nothing
        Dim UpperCustomSpecifyType As String = Nothing
        Dim LowerCustomSpecifyType As String
        Dim CustomSpecifyDirection As String
        Dim odefault As JoineryInfoRenaissance
        Dim bFound As Boolean
        Dim oGrilleBar As GrilleBar
        Dim oGrilleBar2 As GrilleBar
        Dim iCounter As Integer
        Dim oLastContWidth As Single
        Dim oLastContHeight As Single
        Dim changedTotal As Integer

        'oglass is the current window
        LowerCustomSpecifyType = Nothing

        ' The division start point and four LightSpeed offsets are saved in locals here so they
        ' can be restored at the end. The rounding flags and tolerance changed further down are
        ' not restored.
        odefault = GetJoineryTypeForPatternRenaissance(oGlass)
        DivisionStartPoint = odefault.DivisionStartPoint
        HeadOffset = odefault.LightSpeed_HeadOffset
        LeftOffset = odefault.LightSpeed_LeftOffset
        SillOffset = odefault.LightSpeed_SillOffset
        RightOffset = odefault.LightSpeed_RightOffset

        Dim useTrueDLO As Boolean = False
        ' When this holds, daylight-opening types are measured from the glass with zero offsets.
        ' The saved values are written back at the end of the method, guarded by useTrueDLO.
        If ShouldCustomSpecifyDLOTypesUseTrueDLO(oGlass, odefault) = True Then
            'Need to change the control point to OS glass and reset the offset to zero so that the custom specify type will be allowed
            ' b/c the functionality of the custom specify types for DLOs has been hijacked/enhanced to cover inside/outside mullion
            ' patterns
            odefault.DivisionStartPoint = DivisionStartPointEnum.Glass
            odefault.LightSpeed_HeadOffset = 0
            odefault.LightSpeed_LeftOffset = 0
            odefault.LightSpeed_SillOffset = 0
            odefault.LightSpeed_RightOffset = 0
            useTrueDLO = True
        End If

        Dim eWindowType As WindowTypes
        ' Rectangular glass takes the shape of the whole window, so an arched unit is still
        ' treated as arched when its glass pane is a plain rectangle.
        If oGlass.GlassShape = WindowTypes.UnitRectangle Then
            ' If OS is rect then use PWC for DO
            eWindowType = window.WindowType
        Else
            eWindowType = oGlass.GlassShape
        End If

        Dim OBorder As Boolean
        Dim lNumVertDOs As Integer
        Dim lNumHorizDOs As Integer
        ' GetCSNumDOs returns the daylight-opening counts through its ByRef arguments. With
        ' exactly two vertical openings, an uninterrupted circle is handled as a rectangle, which
        ' leaves OBorder False. The top-sprung circle and every other shape keep their type.
        GetCSNumDOs(oGlass, lNumVertDOs, lNumHorizDOs, odefault)
        If lNumVertDOs = 2 Then
            Select Case eWindowType
                Case WindowTypes.CircleUninterrupted
                    eWindowType = WindowTypes.Rectangle
                Case WindowTypes.CircleUninterruptedTopSprung
                Case Else
                    'This handles the standard arch and trapezoid arch termination
            End Select
        End If
        ' OBorder marks arched, circular and trapezoid-arch shapes. It switches on the mirroring
        ' of vertical bars about the glass centre below, and the skipping of the middle vertical
        ' answer during range rounding.
        Select Case eWindowType
            Case WindowTypes.RectangleWithPointedArchPeak, WindowTypes.RectangleWithDomedArchPeak, WindowTypes.CircleUninterrupted, _
            WindowTypes.RectangleWithQuarterCircleTRPeak, WindowTypes.RectangleWithEllipticalArchPeak, WindowTypes.RectangleWithHalfCirclePeak, _
            WindowTypes.RectangleWithTriangularArchPeak, WindowTypes.SemiCircularArch, WindowTypes.RectangleWithQuarterCircleTLPeak, WindowTypes.TrapezoidArch
                OBorder = True
        End Select
        'determine horizontal count
        gbarthick = Grilleapp.BarThickness
        If oGlass.Questions("Custom Specify Type") IsNot Nothing Then
            CustomSpecifyType = oGlass.Questions("Custom Specify Type").CurrentStringValue
            CustomSpecifyType = oGlass.Questions("Custom Specify Type").CurrentStringValue
            ' Only a division type containing "Specify" sets the upper and lower types. Otherwise
            ' both stay Nothing, no Select Case below matches, and only the rounding passes act on
            ' the existing answers.
            If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
                CustomSpecifyType = oGlass.Questions("Custom Specify Type").CurrentStringValue
                UpperCustomSpecifyType = CustomSpecifyType
                LowerCustomSpecifyType = CustomSpecifyType
                'Lower Rectangle
                'This code is used for the urban landmark pattern
                myquestion = oGlass.Questions("Lower Rectangle Specify Type")
                If Not IsNothing(myquestion) Then
                    If myquestion.Visible Then
                        LowerCustomSpecifyType = myquestion.CurrentAnswer.StringValue
                    End If
                End If
            End If
            'This is used to do some mondo enhancements to the DLO Specify Type
            ' so that it can support inside mullion and prairie with rectangular windows.
            If oGlass.Questions("Custom Specify Direction") IsNot Nothing Then
                ' Only the presence of "Bottom to Top" in this text is tested below; any other
                ' value numbers the horizontal answers from the top.
                CustomSpecifyDirection = oGlass.Questions("Custom Specify Direction").CurrentStringValue
            Else
                ' Without a direction question, answers run bottom to top, except for the
                ' top-to-bottom daylight-opening type.
                CustomSpecifyDirection = "Left to Right, Bottom to Top"
                If CustomSpecifyType = "Daylight Opening (Left to Right, Top to Bottom)" Then
                    CustomSpecifyDirection = "Left to Right, Top to Bottom"
                End If
            End If
            ' Builds myBars with one bar per position. A bar is kept only when its midpoint lies
            ' strictly inside the daylight-opening rectangle, so bars centred on its edge are
            ' dropped.
            For Each oGrilleBar In GrilleBars
                Dim CenterX As Single
                Dim CenterY As Single
                CenterX = oGrilleBar.DrawStartX + (oGrilleBar.DrawEndX - oGrilleBar.DrawStartX) / 2
                CenterY = oGrilleBar.DrawStartY + (oGrilleBar.DrawEndY - oGrilleBar.DrawStartY) / 2

                ' Bars that pass the midpoint test are checked against those already kept. Only
                ' horizontal and vertical bars can be rejected as duplicates; circles and
                ' code-path bars are always kept.
                If CenterX > oGlass.DOStartX And CenterX < oGlass.DOStartX + oGlass.DOWidth And CenterY > oGlass.DOStartY And CenterY < oGlass.DOStartY + oGlass.DOHeight Then
                    bFound = False
                    For Each oGrilleBar2 In myBars
                        If oGrilleBar2.GrilleBarType = oGrilleBar.GrilleBarType Then
                            'horizontal check
                            If oGrilleBar.GrilleBarType = GrilleBarTypes.HorizontalBar Then
                                ' A duplicate is a bar of the same type less than one bar
                                ' thickness away. Example: with thickness 0.75, a kept horizontal
                                ' bar at Y 20 and a new one at Y 20.5 give 21.25 > 20 and 19.75 <
                                ' 20, so the new bar is skipped.
                                If oGrilleBar.DrawStartY + gbarthick > oGrilleBar2.DrawStartY And oGrilleBar.DrawStartY - gbarthick < oGrilleBar2.DrawStartY Then
                                    bFound = True
                                    Exit For
                                End If
                                'Vertical check
                            ElseIf oGrilleBar.GrilleBarType = GrilleBarTypes.VerticalBar Then
                                If oGrilleBar.DrawStartX + gbarthick > oGrilleBar2.DrawStartX And oGrilleBar.DrawStartX - gbarthick < oGrilleBar2.DrawStartX Then
                                    bFound = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    If Not bFound Then
                        myBars.Add(oGrilleBar)
                    End If
                End If
            Next

            ' oSortedCS collects Y values of horizontal bars and circle tops, and vSortedCS
            ' collects X values of vertical bars. iVerticalCount indexes oSortedCS and
            ' iHorizontalCount indexes vSortedCS, and each ends one past the last filled slot.
            Dim iVerticalCount, iHorizontalCount As Integer, oSortedCS(), vSortedCS() As Single
            iVerticalCount = 1
            iHorizontalCount = 1
            ' Slot 0 of each array holds 0 and is never read; every loop starts at 1. After
            ' sorting, the 0 stays at index 0 only while all stored coordinates are non-negative.
            ReDim oSortedCS(0), vSortedCS(0)

            For Each oGrilleBar In myBars
                If oGrilleBar.GrilleBarType = GrilleBarTypes.HorizontalBar Then
                    ReDim Preserve oSortedCS(iVerticalCount)
                    oSortedCS(iVerticalCount) = oGrilleBar.DrawStartY
                    iVerticalCount = iVerticalCount + 1
                ElseIf oGrilleBar.GrilleBarType = GrilleBarTypes.VerticalBar Then
                    'This statement relates to Issue 18306 and Specify questions and the inside to inside dialog.
                    If Not OBorder Or (Math.Abs(oGrilleBar.DrawStartX - (oGlass.StartX + oGlass.Width / 2)) < Grilleapp.BarThickness / 2) Then
                        ReDim Preserve vSortedCS(iHorizontalCount)
                        vSortedCS(iHorizontalCount) = oGrilleBar.DrawStartX
                        iHorizontalCount = iHorizontalCount + 1
                    ElseIf OBorder And oGrilleBar.DrawStartX < oGlass.StartX + oGlass.Width / 2 - Grilleapp.BarThickness / 2 Then
                        ReDim Preserve vSortedCS(iHorizontalCount)
                        vSortedCS(iHorizontalCount) = oGrilleBar.DrawStartX
                        iHorizontalCount = iHorizontalCount + 1

                        ReDim Preserve vSortedCS(iHorizontalCount)
                        ' The mirror is taken about the window centre. Example: window StartX 0
                        ' and width 40 with a bar at 10 adds 40 - 10 = 30.
                        vSortedCS(iHorizontalCount) = window.StartX + window.Width - (oGrilleBar.DrawStartX - window.StartX)
                        iHorizontalCount = iHorizontalCount + 1
                    End If
                ElseIf oGrilleBar.GrilleBarType = GrilleBarTypes.Circle Then
                    ' If this is a true circle, back out as if it were a joinery division.
                    If oGlass.GlassShape = WindowTypes.CircleUninterrupted Then
                        ReDim Preserve oSortedCS(iVerticalCount)
                        oSortedCS(iVerticalCount) = oGrilleBar.CenterY + oGrilleBar.Radius
                        iVerticalCount += 1
                    ElseIf oGlass.GlassShape = WindowTypes.CircleUninterruptedTopSprung Then
                        ReDim Preserve oSortedCS(iVerticalCount)
                        If oGrilleBar.DrawStartY > oGrilleBar.DrawEndY Then
                            oSortedCS(iVerticalCount) = oGrilleBar.DrawStartY
                        Else
                            oSortedCS(iVerticalCount) = oGrilleBar.DrawEndY
                        End If
                        iVerticalCount += 1
                    End If
                End If
            Next

            'When looking for a "kiss" between a curved bar and a step bar between a trap and an arch there is uncertain logic
            ' that acknowledges that a circle bar cannot be derived from the step bars.  Therefore, at the arch top, this code
            ' goes thru the questionable logic of determining the left and right "x" locations of the bars that make up the DO.
            ' There may be a less obtrusive way of code this but having the left and right intersections of the curve bar
            ' and the step bar and using those points is more obvious and straightforward
            Dim oArchCircle As GrilleBar
            ' For these configurations, each code-path bar is intersected with the first circle
            ' bar in myBars. If there is no circle bar, nothing is added.
            Select Case oGlass.Questions("Pattern Configuration").CurrentStringValue
                Case "Border", "Ladder", "Ladder Prairie"
                    For Each oGrilleBar In myBars
                        If oGrilleBar.GrilleBarType = GrilleBarTypes.CodePathBar Then
                            oArchCircle = Nothing
                            For Each oGrilleBar2 In myBars
                                If oGrilleBar2.GrilleBarType = GrilleBarTypes.Circle Then
                                    oArchCircle = oGrilleBar2
                                    Exit For
                                End If
                            Next
                            If Not IsNothing(oArchCircle) Then
                                ' The segment is built from the bar's end to its start. After
                                ' GetLineRadiusConnection runs, OLineSeg.EndX is read as the X
                                ' where the bar meets the arch.
                                Dim OLineSeg As New LineSegment(oGrilleBar.DrawEndX, oGrilleBar.DrawEndY, oGrilleBar.DrawStartX, oGrilleBar.DrawStartY)
                                Dim ORadiusSeg As New RadiusSegment(oArchCircle.Radius, oArchCircle.CenterX, oArchCircle.CenterY, oArchCircle.StartRad, oArchCircle.EndRad)
                                GetLineRadiusConnection(OLineSeg, ORadiusSeg, True)
                                bFound = False
                                Dim half As Single = gbarthick / 2
                                For iCounter = 0 To UBound(vSortedCS)
                                    ' And binds tighter than Or here, so a match is an existing X
                                    ' within half a bar of either the intersection X or the bar's
                                    ' own start X. A match anywhere in the array suppresses the
                                    ' new entry.
                                    If vSortedCS(iCounter) + half > OLineSeg.EndX And vSortedCS(iCounter) - half < OLineSeg.EndX _
                                    Or vSortedCS(iCounter) + half > oGrilleBar.DrawStartX And vSortedCS(iCounter) - half < oGrilleBar.DrawStartX Then
                                        bFound = True
                                    End If
                                Next iCounter
                                If Not (bFound) Then
                                    ReDim Preserve vSortedCS(iHorizontalCount)
                                    vSortedCS(iHorizontalCount) = OLineSeg.EndX
                                    iHorizontalCount = iHorizontalCount + 1
                                End If
                            End If
                        End If
                    Next oGrilleBar
            End Select

            ' Sorting gives left-to-right X order and bottom-to-top Y order, the order the
            ' daylight and continuous cases below rely on.
            Array.Sort(oSortedCS)
            Array.Sort(vSortedCS)

            'put DO from check here for issue no. 17436
            Dim ODOWidth As Single
            Dim ODOHeight As Single
            Dim OLastVertCSP As Single
            Dim OLastHorizCSP As Single
            ' GetDOWidth and GetDOHeight return the left and bottom edges of the daylight opening
            ' (oLastContWidth, oLastContHeight) and its size through ByRef arguments. Only the
            ' daylight-opening cases use these values.
            GetDOWidth(oGlass, window, oLastContWidth, ODOWidth, odefault)
            GetDOHeight(oGlass, window, oLastContHeight, ODOHeight, odefault)

            'determine appropriate answer values for "CLCoor from OS U(nit)" OR "CLCoor from OS G(lass)"
            'vertical specifys
            Select Case UpperCustomSpecifyType
                ' Each answer is the absolute bar X minus the unit's left edge, with question n
                ' matching the nth bar from the left.
                Case "CL Coordinates from OS Unit"
                    For iCounter = 1 To UBound(vSortedCS)
                        oGlass.Questions("Vertical Specify " & iCounter).SetCurrentFloatValueAndAnsweredBy(vSortedCS(iCounter) - window.StartX, AnsweredBy.Program)
                    Next iCounter
                Case "CL Coordinates from OS Glass (Baseline)"
                    For iCounter = 1 To UBound(vSortedCS)
                        oGlass.Questions("Vertical Specify " & iCounter).SetCurrentFloatValueAndAnsweredBy(vSortedCS(iCounter) - oGlass.StartX, AnsweredBy.Program)
                    Next iCounter
                ' Continuous answers are the gaps between consecutive bars, measured from the
                ' origin's left edge. One extra question, n+1, takes the gap from the last bar to
                ' the right edge. Example: glass StartX 0, width 30 and bars at 10 and 20 give 10,
                ' 10 and 10.
                Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                    Dim StartX As Single, StartY As Single, U As Single, V As Single
                    ' This inner choice tests CustomSpecifyType, which holds the same string as
                    ' UpperCustomSpecifyType at this point. StartY and V are not used for the
                    ' vertical answers.
                    Select Case CustomSpecifyType
                        Case "CL Coordinates from OS Glass (Continuous)"
                            StartX = oGlass.StartX : StartY = oGlass.StartY : U = oGlass.Width : V = oGlass.Height
                        Case "CL Coordinates from OS Unit (Continuous)"
                            StartX = window.StartX : StartY = window.StartY : U = window.Width : V = window.Height
                    End Select
                    'skip first div because of * inside mullion

                    For iCounter = 1 To UBound(vSortedCS)
                        iNumWide = iCounter
                        If iCounter = 1 Then
                            oGlass.Questions("Vertical Specify " & iNumWide).SetCurrentFloatValueAndAnsweredBy(vSortedCS(iCounter) - StartX, AnsweredBy.Program)
                        Else
                            oGlass.Questions("Vertical Specify " & iNumWide).SetCurrentFloatValueAndAnsweredBy(vSortedCS(iCounter) - OLastVertCSP, AnsweredBy.Program)
                        End If
                        If iCounter = UBound(vSortedCS) Then
                            oGlass.Questions("Vertical Specify " & iNumWide + 1).SetCurrentFloatValueAndAnsweredBy(StartX + U - (vSortedCS(iCounter)), AnsweredBy.Program)
                        End If
                        OLastVertCSP = vSortedCS(iCounter)
                    Next iCounter
                ' Daylight answers are clear glass widths. Example: edge 2, opening 30, bar
                ' thickness 1 and bars at 12 and 22 give 12 - 2 - 0.5 = 9.5, then 22 - 12 - 1 = 9,
                ' then 2 + 30 - 22 - 0.5 = 9.5, which totals 30 minus the two bars.
                Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                    For iCounter = 1 To UBound(vSortedCS)
                        iNumWide = iCounter
                        If iCounter = 1 Then
                            oGlass.Questions("Vertical Specify " & iNumWide).SetCurrentFloatValueAndAnsweredBy(vSortedCS(iCounter) - oLastContWidth - (gbarthick / 2), AnsweredBy.Program)
                        Else
                            oGlass.Questions("Vertical Specify " & iNumWide).SetCurrentFloatValueAndAnsweredBy(vSortedCS(iCounter) - OLastVertCSP - gbarthick, AnsweredBy.Program)
                        End If
                        If iCounter = UBound(vSortedCS) Then
                            oGlass.Questions("Vertical Specify " & iNumWide + 1).SetCurrentFloatValueAndAnsweredBy(oLastContWidth + ODOWidth - vSortedCS(iCounter) - (gbarthick / 2), AnsweredBy.Program)
                        End If
                        OLastVertCSP = vSortedCS(iCounter)
                    Next
                Case "Hub(s) Width", "Outside to Outside"
                    'special case "Hub(s) with" cslogic
                    Dim OHWidth As Single = 0
                    ' Only "Outside to Outside" adds one bar thickness, so the span covers both
                    ' bar edges. "Hub(s) Width" gives centreline to centreline.
                    If CustomSpecifyType = "Outside to Outside" Then OHWidth = gbarthick
                    If UBound(vSortedCS) >= 1 Then
                        Dim OHorzCount As Integer
                        ' The pair count is half the bar count, rounded down, so an odd middle bar
                        ' is left unpaired. Example: three bars gives UBound 3, and 3 / 2 = 1.5
                        ' differs from CInt(1.5) = 2, so the count is (3 - 1) / 2 = 1.
                        If (UBound(vSortedCS) / 2) = CInt((UBound(vSortedCS) / 2)) Then
                            OHorzCount = ((UBound(vSortedCS) / 2))
                        Else
                            OHorzCount = ((UBound(vSortedCS) - 1) / 2)
                        End If
                        For iCounter = 1 To OHorzCount
                            ' Bars are paired from the outside in, and the outermost pair is
                            ' written to the highest question. Example: X 10, 15, 25 and 30 give
                            ' Vertical Specify 2 = 30 - 10 = 20 and Vertical Specify 1 = 25 - 15 =
                            ' 10.
                            oGlass.Questions("Vertical Specify " & (OHorzCount - (iCounter - 1))).SetCurrentFloatValueAndAnsweredBy(vSortedCS((UBound(vSortedCS)) - (iCounter - 1)) - vSortedCS(iCounter) + OHWidth, AnsweredBy.Program)
                        Next
                    End If
            End Select

            'Determine appropriate answer values for "CLCoor from OS U(nit)" OR "CLCoor from OS G(lass)"
            'Horizontal Specifys
            Select Case LowerCustomSpecifyType
                Case "CL Coordinates from OS Unit"
                    For iCounter = 1 To UBound(oSortedCS)
                        If InStr(CustomSpecifyDirection, "Bottom to Top") > 0 Then
                            ' Bottom to top, question n is the nth bar's height above the unit's
                            ' bottom edge.
                            oGlass.Questions("Horizontal Specify " & iCounter).SetCurrentFloatValueAndAnsweredBy(oSortedCS(iCounter) - window.StartY, AnsweredBy.Program)
                        Else
                            ' Otherwise the numbering is reversed and the value is measured down
                            ' from the unit's top. Example: with three bars, the lowest bar goes
                            ' to question 3.
                            iNumWide = UBound(oSortedCS) + 1 - iCounter
                            oGlass.Questions("Horizontal Specify " & iNumWide).SetCurrentFloatValueAndAnsweredBy(window.StartY + window.Height - oSortedCS(iCounter), AnsweredBy.Program)
                        End If
                    Next iCounter
                Case "CL Coordinates from OS Glass (Baseline)"
                    For iCounter = 1 To UBound(oSortedCS)
                        If InStr(CustomSpecifyDirection, "Bottom to Top") > 0 Then
                            oGlass.Questions("Horizontal Specify " & iCounter).SetCurrentFloatValueAndAnsweredBy(oSortedCS(iCounter) - oGlass.StartY, AnsweredBy.Program)
                        Else
                            iNumWide = UBound(oSortedCS) + 1 - iCounter
                            oGlass.Questions("Horizontal Specify " & iNumWide).SetCurrentFloatValueAndAnsweredBy(oGlass.StartY + oGlass.Height - oSortedCS(iCounter), AnsweredBy.Program)
                        End If
                    Next iCounter
                Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                    Dim StartX As Single, StartY As Single, U As Single, V As Single
                    ' The origin is chosen from LowerCustomSpecifyType, so a lower-rectangle
                    ' override also changes which edges are used.
                    Select Case LowerCustomSpecifyType
                        Case "CL Coordinates from OS Glass (Continuous)"
                            StartX = oGlass.StartX : StartY = oGlass.StartY : U = oGlass.Width : V = oGlass.Height
                        Case "CL Coordinates from OS Unit (Continuous)"
                            StartX = window.StartX : StartY = window.StartY : U = window.Width : V = window.Height
                    End Select

                    For iCounter = 1 To UBound(oSortedCS)
                        If InStr(CustomSpecifyDirection, "Bottom to Top") > 0 Then
                            iNumWide = iCounter
                        Else
                            ' Top to bottom, the lowest gap takes the highest number, UBound + 1.
                            ' Example: StartY 0, V 36 and bars at 12 and 24 give Q3 = 12 for the
                            ' bottom gap, Q2 = 12 for the middle gap, and Q1 = 36 - 24 = 12 for
                            ' the top remainder.
                            iNumWide = UBound(oSortedCS) + 2 - iCounter
                        End If

                        If iCounter = 1 Then
                            oGlass.Questions("Horizontal Specify " & iNumWide).SetCurrentFloatValueAndAnsweredBy(oSortedCS(iCounter) - StartY, AnsweredBy.Program)
                        Else
                            oGlass.Questions("Horizontal Specify " & iNumWide).SetCurrentFloatValueAndAnsweredBy(oSortedCS(iCounter) - OLastHorizCSP, AnsweredBy.Program)
                        End If

                        ' Continuous labels are reversed when going bottom to top, this next section brings back
                        ' the last horizontal division
                        If iCounter = UBound(oSortedCS) Then
                            If InStr(CustomSpecifyDirection, "Bottom to Top") > 0 Then
                                ' The remainder above the top bar goes one number past the last
                                ' gap written when numbering upward, and one number before it when
                                ' numbering downward.
                                oGlass.Questions("Horizontal Specify " & iNumWide + 1).SetCurrentFloatValueAndAnsweredBy(StartY + V - oSortedCS(iCounter), AnsweredBy.Program)
                            Else
                                oGlass.Questions("Horizontal Specify " & iNumWide - 1).SetCurrentFloatValueAndAnsweredBy(StartY + V - oSortedCS(iCounter), AnsweredBy.Program)
                            End If
                        End If
                        OLastHorizCSP = oSortedCS(iCounter)
                    Next iCounter
                ' Horizontal clear-glass heights use the same arithmetic as the vertical daylight
                ' case, with oLastContHeight and ODOHeight as the edge and size, and numbering
                ' follows the same direction rules as the continuous case.
                Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                    'Skip 1st horizontal div. b/c inside mullion done with * at WH-1/2 and gbar-1/2 at D.O.
                    For iCounter = 1 To UBound(oSortedCS)
                        If InStr(CustomSpecifyDirection, "Bottom to Top") > 0 Then
                            iNumWide = iCounter
                        Else
                            iNumWide = UBound(oSortedCS) + 2 - iCounter
                        End If
                        If iCounter = 1 Then
                            oGlass.Questions("Horizontal Specify " & iNumWide).SetCurrentFloatValueAndAnsweredBy(oSortedCS(iCounter) - oLastContHeight - (gbarthick / 2), AnsweredBy.Program)
                        Else
                            oGlass.Questions("Horizontal Specify " & iNumWide).SetCurrentFloatValueAndAnsweredBy(oSortedCS(iCounter) - OLastHorizCSP - gbarthick, AnsweredBy.Program)
                        End If
                        If iCounter = UBound(oSortedCS) Then
                            If InStr(CustomSpecifyDirection, "Bottom to Top") > 0 Then
                                oGlass.Questions("Horizontal Specify " & (iNumWide + 1)).SetCurrentFloatValueAndAnsweredBy(oLastContHeight + ODOHeight - oSortedCS(iCounter) - (gbarthick / 2), AnsweredBy.Program)
                            Else
                                oGlass.Questions("Horizontal Specify " & (iNumWide - 1)).SetCurrentFloatValueAndAnsweredBy(oLastContHeight + ODOHeight - oSortedCS(iCounter) - (gbarthick / 2), AnsweredBy.Program)
                            End If
                        End If
                        OLastHorizCSP = oSortedCS(iCounter)
                    Next
            End Select

            '----- Start of New Code with LS Offsets and rounding

            If odefault.RoundBarLocationsTolerance <= 0 Then odefault.RoundBarLocationsTolerance = 0.03125

            'START New Code for Issue 41787 - DLO/OS questions not rounding when defined.

            Dim firstAjustVert As Single = 0
            ' With rounding from glass turned on, the vertical rounding pass below is skipped,
            ' unless any "Vertical Changed n" answer is "True". The scan runs over consecutive
            ' numbers and stops at the first missing question.
            If odefault.RoundBarXLocationsfromGlass = True Then
                'If question adjusted by DLO or OS, then set firstVertQuestionAdjust to false to avoid 2nd go round of adjusting final col/row by roundBarLocations.
                iCounter = 1
                Do While oGlass.Questions("Vertical Changed " & iCounter) IsNot Nothing
                    If oGlass.Questions("Vertical Changed " & iCounter).CurrentStringValue = "True" Then
                        odefault.RoundBarXLocationsfromGlass = False
                        Exit Do
                    End If
                    iCounter += 1
                Loop
            End If

            If odefault.RoundBarXLocationsfromGlass = False Then

                ' numVisWide counts the visible vertical answers. isVisible is set only for the
                ' two non-continuous CL types, and with OBorder it picks the middle question to
                ' leave unrounded in range mode.
                Dim numVisWide As Integer = 0
                Dim isVisible As Boolean = False

                'Count number of visible.
                iCounter = 1
                Do While oGlass.Questions("Vertical Specify " & iCounter) IsNot Nothing
                    If Not (oGlass.Questions("Vertical Specify " & iCounter) Is Nothing) AndAlso oGlass.Questions("Vertical Specify " & iCounter).Visible Then
                        numVisWide = numVisWide + 1
                    End If
                    iCounter += 1
                Loop

                Select Case CustomSpecifyType
                    Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"

                        'HotFix for 41739
                        isVisible = True

                End Select

                'Normal loop for all specify types.
                iCounter = 1
                Do While oGlass.Questions("Vertical Specify " & iCounter) IsNot Nothing
                    If Not (oGlass.Questions("Vertical Specify " & iCounter) Is Nothing) AndAlso oGlass.Questions("Vertical Specify " & iCounter).Visible Then

                        'START Code mods for Rounding
                        ' If RoundBarLocations tolerance exists, do not adjust width question loop to prevent infinite loop in LS Renaissance Pattern SetSpecifyValues F()

                        If CInt(odefault.RoundBarLocationsTolerance) > 0 Then
                            'START Code Adjustments for UW and LS Rounding
                            Dim sValue As String
                            ' The value is rounded to one more decimal than the tolerance, then
                            ' cut to the tolerance's digit count by taking the text up to that
                            ' many places after the point. Example: tolerance 2 and 10.4567 round
                            ' to "10.457", and the cut gives 10.45. Whole numbers, which have no
                            ' point, are left as they are.
                            If InStr(CStr(oGlass.Questions("Vertical Specify " & iCounter).CurrentFloatValue), ".") > 0 Then   'If decimal value returned
                                sValue = CStr(CDbl(oGlass.Questions("Vertical Specify " & iCounter).CurrentFloatValue))
                                sValue = CStr(Math.Round(CSng(sValue), CInt(odefault.RoundBarLocationsTolerance) + 1))
                                If InStr(sValue, ".") > 0 Then
                                    oGlass.Questions("Vertical Specify " & iCounter).SetCurrentFloatValueAndAnsweredBy(CSng(Mid(sValue, 1, InStr(sValue, ".") + CInt(odefault.RoundBarLocationsTolerance))), AnsweredBy.Program)
                                Else
                                    oGlass.Questions("Vertical Specify " & iCounter).SetCurrentFloatValueAndAnsweredBy(Convert.ToSingle(sValue), AnsweredBy.Program)     'value is integer string
                                End If
                            End If
                            ' firstAjustVert sums the visible answers after rounding. The
                            ' continuous top-up below compares that sum with the full width.
                            firstAjustVert += oGlass.Questions("Vertical Specify " & iCounter).CurrentFloatValue

                        ElseIf odefault.CustomSpecifyRounding = RoundEnum.Nearest Then
                            'Issue 18433 Fix - RoundAnswers should only round visible Vert Spec Questions.
                            ' Inside to Outside and others shift spec answers to not end with odd fractions.
                            oGlass.Questions("Vertical Specify " & iCounter).SetCurrentFloatValueAndAnsweredBy(RoundNearest(oGlass.Questions("Vertical Specify " & iCounter).CurrentFloatValue, odefault.RoundBarLocationsTolerance), AnsweredBy.Program)
                            firstAjustVert += oGlass.Questions("Vertical Specify " & iCounter).CurrentFloatValue

                        ElseIf odefault.CustomSpecifyRounding = RoundEnum.Range Then
                            ' Range rounding leaves user-changed answers untouched; only answers
                            ' whose "Vertical Changed n" reads "False", compared without regard to
                            ' case, are rounded.
                            If UCase(oGlass.Questions("Vertical Changed " & iCounter).CurrentStringValue) = UCase("False") Then
                                'Next if is designed to not round the odd number center vertical bar when asymmetric and "Custom Specify" = "Outside to Outside"
                                'in the case of an asymmetric Ladder Prairie with Even Vertical Joinery Divisions.
                                If Not (OBorder = True And iCounter = (numVisWide + 1) / 2 And isVisible = True) Then
                                    oGlass.Questions("Vertical Specify " & iCounter).SetCurrentFloatValueAndAnsweredBy(RoundNearest(oGlass.Questions("Vertical Specify " & iCounter).CurrentFloatValue, odefault.RoundBarLocationsTolerance), AnsweredBy.Program)
                                End If
                            End If
                            firstAjustVert += oGlass.Questions("Vertical Specify " & iCounter).CurrentFloatValue
                        End If

                    End If
                    iCounter += 1
                Loop

            End If

            'Code below now looks for value if rounding turned off or tolerance is zero.  All vert specifies are proportionately adjusted
            'if question was changed by DLO or OS questions and rounded to attempt to get them to total window width.
            If CInt(odefault.RoundBarLocationsTolerance) = 0 Then

                Select Case UpperCustomSpecifyType
                    Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"

                        If firstAjustVert > 0 Then

                            Select Case UpperCustomSpecifyType
                                Case "CL Coordinates from OS Glass (Continuous)"
                                    ' The sum now becomes the remainder still to be added. It can
                                    ' be negative, which shrinks the answers.
                                    firstAjustVert = oGlass.Width - firstAjustVert
                                Case "CL Coordinates from OS Unit (Continuous)"
                                    firstAjustVert = window.Width - firstAjustVert
                            End Select

                            If odefault.WideHighReference = WideHighReference.BarCount Then
                                iSpecifyCount = oGlass.Questions("Number Wide").CurrentFloatValue + 1
                            Else
                                iSpecifyCount = oGlass.Questions("Number Wide").CurrentFloatValue
                            End If

                            ' The count used for the adjustment is iHorizontalCount, one more than
                            ' the number of vertical bar positions. That matches the n+1
                            ' continuous answers.
                            iSpecifyCount = iHorizontalCount 'vert div count variable

                            ' When both end answers were changed, the remainder is split evenly
                            ' over the unchanged answers. Example: a remainder of 0.3 with three
                            ' unchanged answers adds 0.1 to each, and if every answer was changed,
                            ' nothing is added.
                            If oGlass.Questions("Vertical Changed 1").CurrentStringValue = "True" And oGlass.Questions("Vertical Changed " & iSpecifyCount).CurrentStringValue = "True" And Not (odefault.CustomSpecifyRounding = RoundEnum.Nearest) Then
                                changedTotal = 0
                                For iCounter = 1 To iSpecifyCount
                                    If Not oGlass.Questions("Vertical Changed " & iCounter).CurrentStringValue = "True" Then
                                        changedTotal += 1
                                    End If
                                Next iCounter

                                If changedTotal > 0 Then
                                    firstAjustVert = firstAjustVert / changedTotal
                                    For iCounter = 1 To iSpecifyCount
                                        If Not oGlass.Questions("Vertical Changed " & iCounter).CurrentStringValue = "True" Then
                                            ' The adjustment writes CurrentFloatValue directly,
                                            ' without the AnsweredBy.Program marking used by the
                                            ' earlier writes.
                                            oGlass.Questions("Vertical Specify " & iCounter).CurrentFloatValue += firstAjustVert
                                        End If
                                    Next iCounter
                                End If
                            ElseIf (oGlass.Questions("Vertical Changed 1").CurrentStringValue = "True" Or oGlass.Questions("Vertical Changed " & iSpecifyCount).CurrentStringValue = "True") And Not (odefault.CustomSpecifyRounding = RoundEnum.Nearest) Then
                                'If one of the prairie bar location questions changed, then adjust the other bar location question by the delta.
                                If oGlass.Questions("Vertical Changed 1").CurrentStringValue = "True" Then
                                    ' When exactly one end was changed by the user, the opposite
                                    ' end absorbs the whole remainder.
                                    oGlass.Questions("Vertical Specify " & iSpecifyCount).CurrentFloatValue += firstAjustVert
                                Else
                                    oGlass.Questions("Vertical Specify 1").CurrentFloatValue += firstAjustVert
                                End If
                            Else
                                ' 856 if both self or other was changed then to particular adjust otherwise evenly divide the adjust value.
                                oGlass.Questions("Vertical Specify 1").CurrentFloatValue += (firstAjustVert / 2)
                                ' In every other case, including Nearest rounding, the two end
                                ' answers each take half. Example: a remainder of 0.25 adds 0.125
                                ' to each end.
                                oGlass.Questions("Vertical Specify " & iSpecifyCount).CurrentFloatValue += (firstAjustVert / 2)
                            End If
                        End If
                End Select

            End If

            ' The accumulator is reset and reused for the horizontal sum.
            firstAjustVert = 0
            ' Horizontal rounding is gated the same way, by the "Horizontal Changed n" answers.
            If odefault.RoundBarYLocationsfromGlass = True Then
                'If question adjusted by DLO or OS, then set firstHorizQuestionAdjust to false to avoid 2nd go round of adjusting final col/row by roundBarLocations.
                iCounter = 1
                Do While oGlass.Questions("Horizontal Changed " & iCounter) IsNot Nothing
                    If oGlass.Questions("Horizontal Changed " & iCounter).CurrentStringValue = "True" Then
                        odefault.RoundBarYLocationsfromGlass = False
                        Exit Do
                    End If
                    iCounter += 1
                Loop
            End If

            If odefault.RoundBarYLocationsfromGlass = False Then
                'Normal loop for all specify types.
                iCounter = 1
                ' The horizontal pass rounds as the vertical one does, but range mode has no
                ' middle-answer skip.
                Do While oGlass.Questions("Horizontal Specify " & iCounter) IsNot Nothing
                    If (Not oGlass.Questions("Horizontal Specify " & iCounter) Is Nothing) AndAlso oGlass.Questions("Horizontal Specify " & iCounter).Visible Then

                        If CInt(odefault.RoundBarLocationsTolerance) > 0 Then
                            'Append number of digits fraction desired.
                            Dim iString As String
                            If InStr(CStr(oGlass.Questions("Horizontal Specify " & iCounter).CurrentFloatValue), ".") > 0 Then  'If decimal value returned then add number of digits from Rounding value
                                iString = CStr(CDbl(oGlass.Questions("Horizontal Specify " & iCounter).CurrentFloatValue))
                                iString = CStr(Math.Round(CSng(iString), CInt(odefault.RoundBarLocationsTolerance) + 1))
                                If InStr(iString, ".") > 0 Then
                                    oGlass.Questions("Horizontal Specify " & iCounter).SetCurrentFloatValueAndAnsweredBy(CSng(Mid(iString, 1, InStr(iString, ".") + CInt(odefault.RoundBarLocationsTolerance))), AnsweredBy.Program)
                                Else
                                    oGlass.Questions("Horizontal Specify " & iCounter).SetCurrentFloatValueAndAnsweredBy(Convert.ToSingle(iString), AnsweredBy.Program)     'value is integer string
                                End If
                            End If
                            firstAjustVert += oGlass.Questions("Horizontal Specify " & iCounter).CurrentFloatValue

                        ElseIf odefault.CustomSpecifyRounding = RoundEnum.Nearest Then
                            oGlass.Questions("Horizontal Specify " & iCounter).SetCurrentFloatValueAndAnsweredBy(RoundNearest(oGlass.Questions("Horizontal Specify " & iCounter).CurrentFloatValue, odefault.RoundBarLocationsTolerance), AnsweredBy.Program)
                            firstAjustVert += oGlass.Questions("Horizontal Specify " & iCounter).CurrentFloatValue

                        ElseIf odefault.CustomSpecifyRounding = RoundEnum.Range Then

                            If UCase(oGlass.Questions("Horizontal Changed " & iCounter).CurrentStringValue) = UCase("False") Then
                                oGlass.Questions("Horizontal Specify " & iCounter).SetCurrentFloatValueAndAnsweredBy(RoundNearest(oGlass.Questions("Horizontal Specify " & iCounter).CurrentFloatValue, odefault.RoundBarLocationsTolerance), AnsweredBy.Program)
                            End If
                            firstAjustVert += oGlass.Questions("Horizontal Specify " & iCounter).CurrentFloatValue

                        End If

                    End If
                    iCounter += 1
                Loop

            End If

            'Code above adjusted horizonal spec values.  The rounding tolerances are associated with a single vertical tolerance
            'It is possible for a vertical tolerance to be zero while a horizontal tolerance is non-zero
            'This code adjusts the horizontal specifies if any question is flex, round is on, but the tolerance is zero.
            If CInt(odefault.RoundBarLocationsTolerance) = 0 Then

                Select Case LowerCustomSpecifyType
                    Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                        If firstAjustVert > 0 Then

                            Select Case LowerCustomSpecifyType
                                Case "CL Coordinates from OS Glass (Continuous)"
                                    firstAjustVert = oGlass.Height - firstAjustVert
                                Case "CL Coordinates from OS Unit (Continuous)"
                                    firstAjustVert = window.Height - firstAjustVert
                            End Select

                            'Hardcode iSpecifyCount to 20, loop down to discover last question.
                            iSpecifyCount = 20
                            ' The last answer is found by stepping down from 20 over existing
                            ' hidden questions. The scan stops at the first visible one, or at
                            ' once when no question has that number.
                            Do While Not (oGlass.Questions("Horizontal Specify " & iSpecifyCount) Is Nothing)
                                If oGlass.Questions("Horizontal Specify " & iSpecifyCount).Visible Then
                                    Exit Do
                                Else
                                    iSpecifyCount -= 1
                                End If
                            Loop

                            If oGlass.Questions("Horizontal Changed 1").CurrentStringValue = "True" And oGlass.Questions("Horizontal Changed " & iSpecifyCount).CurrentStringValue = "True" And Not (odefault.CustomSpecifyRounding = RoundEnum.Nearest) Then
                                changedTotal = 0
                                For iCounter = 1 To iSpecifyCount
                                    If Not oGlass.Questions("Horizontal Changed " & iCounter).CurrentStringValue = "True" Then
                                        changedTotal += 1
                                    End If
                                Next iCounter

                                If changedTotal > 0 Then
                                    firstAjustVert = firstAjustVert / changedTotal
                                    For iCounter = 1 To iSpecifyCount
                                        If Not oGlass.Questions("Horizontal Changed " & iCounter).CurrentStringValue = "True" Then
                                            oGlass.Questions("Horizontal Specify " & iCounter).CurrentFloatValue += firstAjustVert
                                        End If
                                    Next iCounter
                                End If
                            ElseIf (oGlass.Questions("Horizontal Changed 1").CurrentStringValue = "True" Or oGlass.Questions("Horizontal Changed " & iSpecifyCount).CurrentStringValue = "True") And Not (odefault.CustomSpecifyRounding = RoundEnum.Nearest) Then
                                'If one of the prairie bar location questions changed, then adjust the other bar location question by the delta.
                                If oGlass.Questions("Horizontal Changed 1").CurrentStringValue = "True" Then
                                    oGlass.Questions("Horizontal Specify " & iSpecifyCount).CurrentFloatValue += firstAjustVert
                                Else
                                    oGlass.Questions("Horizontal Specify 1").CurrentFloatValue += firstAjustVert
                                End If
                            Else
                                ' 856 if both self or other was changed then to particular adjust otherwise evenly divide the adjust value.
                                oGlass.Questions("Horizontal Specify 1").CurrentFloatValue += (firstAjustVert / 2)
                                oGlass.Questions("Horizontal Specify " & iSpecifyCount).CurrentFloatValue += (firstAjustVert / 2)
                            End If
                        End If
                End Select

            End If
            'END New Code for Issue 41787 - DLO/OS questions not rounding when defined.
        End If

        ' The start point and offsets switched at the top are written back, so later callers see
        ' the configured values.
        If useTrueDLO = True Then
            'Restore these values
            odefault.DivisionStartPoint = DivisionStartPoint
            odefault.LightSpeed_HeadOffset = HeadOffset
            odefault.LightSpeed_LeftOffset = LeftOffset
            odefault.LightSpeed_SillOffset = SillOffset
            odefault.LightSpeed_RightOffset = RightOffset
        End If
    End Sub

#End Region

End Class
