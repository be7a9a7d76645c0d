' Fills in the numbered "Horizontal Specify n" and "Vertical Specify n" answers of one glass from
' the grille bars already laid out in GrilleBars, in the measuring style named by its "Custom
' Specify Type" question. SetSpecifyValues first saves the current specify values when bars are
' brought through. It then takes the bars whose midpoints fall inside the daylight opening, sorts
' their positions, clears every specify question to -1 and refills them as coordinates, gaps,
' daylight sizes or mirrored pair widths. Next it rounds the values as JoineryInfo directs, puts
' any rounding remainder of the continuous types back into the end gaps, and marks "Changed"
' questions where a brought-through value moved. JoineryInfo's division start point and offsets
' may be overridden during the call and are put back at the end.
Imports ZALDETIA.Arrangements.ServerLibrary
Imports ZALDETIA.BarClusterPatterns.Library
Imports ZALDETIA.BarClusterPatterns.Library.SequenceNumberChangeStrategyStatics
Imports ZALDETIA.BarClusterPatterns.Library.GrillePatternStatics
Imports System.Xml.Serialization

Partial Public MustInherit Class RectangleBasePattern
    Inherits PatternLibrary


    ''' <summary>
    ''' Needs Me.GrilleBars to hold drawn bar coordinates and Me.window and Me.glass to be set. Its
    ''' only output is written to the glass questions and to JoineryInfo. Specify values are written
    ''' as program answers through SetCurrentFloatValueAndAnsweredBy, except in the remainder
    ''' adjustments further down, which assign CurrentFloatValue directly.
    ''' </summary>
    Public Overrides Sub SetSpecifyValues(ByVal oGlass As Glass)

        ' JoineryInfo is read and also written below, both for the true-DLO override and for the
        ' rounding settings. GetDOWidth, GetDOHeight and PopulateBarThicknesses all receive it, so
        ' they see any temporary override.
        Dim JoineryInfo As JoineryInfoRectangle = GetJoineryTypeForPatternRectangle(oGlass)
        ' VertBarFirstGap and LastVertBarLoc carry the previous bar's position from one loop pass
        ' to the next. VertBarFirstGap is used for vertical bars and LastVertBarLoc for horizontal
        ' bars.
        Dim VertBarFirstGap As Single
        Dim LastVertBarLoc As Single
        Dim VertBarAlready As Boolean
        Dim HorizBarAlready As Boolean
        ' Bars chosen for measuring. A bar joins only if its midpoint is inside the DLO and no bar
        ' of the same type already chosen lies within one bar thickness of it.
        Dim selectedFreeformObjects As GrilleBarList = New GrilleBarList

        ' Default thickness, used both for the duplicate test and as the fallback passed to
        ' PopulateBarThicknesses.
        Dim BarThickness As Single = Grilleapp.BarThickness

        ' Saved positive horizontal (alSpecVals) and vertical (alSpecValsdtl) specify values,
        ' taken before recalculation and compared at the end to flag values that moved.
        Dim alSpecVals As New List(Of Single)
        Dim alSpecValsdtl As New List(Of Single)

        Dim sing2 As Single
        Dim sing3 As Single
        Dim q As ParadigmPlus.Question
        ' The original division start point and light offsets, kept so the true-DLO override can
        ' be undone at the end.
        Dim localDivisionStartPoint As DivisionStartPointEnum = JoineryInfo.DivisionStartPoint
        Dim localLightSpeed_HeadOffset As Single = JoineryInfo.LightSpeed_HeadOffset
        Dim localLightSpeed_LeftOffset As Single = JoineryInfo.LightSpeed_LeftOffset
        Dim localLightSpeed_SillOffset As Single = JoineryInfo.LightSpeed_SillOffset
        Dim localLightSpeed_RightOffset As Single = JoineryInfo.LightSpeed_RightOffset
        Dim TreatJoineriesAsDirectlyAbutting As Boolean = False


        ' When the custom specify DLO types should use the true DLO, measuring starts at the DLO
        ' with all four offsets at zero. TreatJoineriesAsDirectlyAbutting records that the
        ' original values must be restored.
        If ShouldCustomSpecifyDLOTypesUseTrueDLO(oGlass, DirectCast(JoineryInfo, JoineryInfo)) Then
            JoineryInfo.DivisionStartPoint = BasePatternLibrary.DivisionStartPointEnum.DivisionIsDLO
            JoineryInfo.LightSpeed_HeadOffset = 0.0
            JoineryInfo.LightSpeed_LeftOffset = 0.0
            JoineryInfo.LightSpeed_SillOffset = 0.0
            JoineryInfo.LightSpeed_RightOffset = 0.0
            TreatJoineriesAsDirectlyAbutting = True
        End If

        VertBarAlready = False
        ' q is reused for each optional question, and a missing question leaves the flag False.
        q = oGlass.Questions("Bring Vertical Bars Through")
        If Not q Is Nothing Then
            ' Bars count as already placed when the answer is Yes, when it is Custom Aligned and
            ' the question is visible, or when all daylight openings are the same and this glass
            ' is not Me.glass(0). Or and And here evaluate both sides.
            If q.CurrentStringValue = "Yes" Or (q.CurrentStringValue = "Custom Aligned" And q.Visible) Or (JoineryInfo.AllDOsSame And Not oGlass Is Me.glass(0)) Then
                VertBarAlready = True
            End If
        End If

        HorizBarAlready = False
        q = oGlass.Questions("Bring Horizontal Bars Through")
        If Not q Is Nothing Then
            If q.CurrentStringValue = "Yes" Or (q.CurrentStringValue = "Custom Aligned" And q.Visible) Or (JoineryInfo.AllDOsSame And Not oGlass Is Me.glass(0)) Then
                HorizBarAlready = True
            End If
        End If

        ' The loop stops at the first missing question number. Values of zero or less are dropped
        ' without a placeholder, so list item i matches question i + 1 only when every earlier
        ' value was positive.
        If HorizBarAlready = True Then
            Dim i2 As Integer = 1
            While Not oGlass.Questions("Horizontal Specify " & i2) Is Nothing
                If oGlass.Questions("Horizontal Specify " & i2).CurrentFloatValue > 0 Then
                    alSpecVals.Add(oGlass.Questions("Horizontal Specify " & i2).CurrentFloatValue)

                End If
                i2 = i2 + 1
            End While
        End If

        ' The same snapshot, taken for the vertical values.
        If VertBarAlready = True Then
            Dim i2 As Integer = 1
            While Not oGlass.Questions("Vertical Specify " & i2) Is Nothing
                If oGlass.Questions("Vertical Specify " & i2).CurrentFloatValue > 0 Then
                    alSpecValsdtl.Add(oGlass.Questions("Vertical Specify " & i2).CurrentFloatValue)

                End If
                i2 = i2 + 1
            End While
        End If

        ' Everything up to the matching End If runs only when the glass has a Custom Specify Type
        ' question. Without it, only the change flags and the restore at the end run.
        If Not oGlass.Questions("Custom Specify Type") Is Nothing Then

            Dim CustomSpecifyType As String = oGlass.Questions("Custom Specify Type").CurrentStringValue

            Dim CustomSpecifyDirection As String
            ' Without a direction question the default is Bottom to Top. The one exception is the
            ' Daylight Opening (Left to Right, Top to Bottom) type, which reverses the horizontal
            ' order. Later code only tests whether the text contains Bottom to Top.
            If Not oGlass.Questions("Custom Specify Direction") Is Nothing Then
                CustomSpecifyDirection = oGlass.Questions("Custom Specify Direction").CurrentStringValue
            Else
                CustomSpecifyDirection = "Left to Right, Bottom to Top"
                If CustomSpecifyType = "Daylight Opening (Left to Right, Top to Bottom)" Then
                    CustomSpecifyDirection = "Left to Right, Top to Bottom"
                End If
            End If

            For Each barCL As GrilleBar In Me.GrilleBars
                ' The inside test uses the midpoint of the drawn bar, so a bar whose ends run past
                ' the DLO still counts when its centre lies inside.
                Dim xCL As Single = barCL.DrawStartX + (barCL.DrawEndX - barCL.DrawStartX) / 2
                Dim yCL As Single = barCL.DrawStartY + (barCL.DrawEndY - barCL.DrawStartY) / 2

                ' The comparisons are strict, so a midpoint exactly on a DLO edge is excluded.
                If xCL > oGlass.DOStartX And xCL < oGlass.DOStartX + oGlass.DOWidth And yCL > oGlass.DOStartY And yCL < oGlass.DOStartY + oGlass.DOHeight Then

                    ' Removes near-duplicates of the same type. With BarThickness 0.75 and a
                    ' chosen horizontal bar at DrawStartY 10, a candidate at 10.5 is rejected
                    ' because 11.25 > 10 and 9.75 < 10. A candidate at 10.75 is kept, because 10.0
                    ' is not below 10.
                    Dim incorrectBar As Boolean = False
                    For Each bar As GrilleBar In selectedFreeformObjects
                        If bar.GrilleBarType = barCL.GrilleBarType Then
                            '4/5/13 Bug 12109 Our current pattern grille voided detail for one of the neighbors incorrectly and in the end the dlo's were 1 mm larger on all 4 sides.
                            If barCL.GrilleBarType = GrilleBarTypes.Horizontal Then
                                If barCL.DrawStartY + BarThickness > bar.DrawStartY And barCL.DrawStartY - BarThickness < bar.DrawStartY Then
                                    incorrectBar = True
                                    Exit For
                                End If

                            ElseIf barCL.GrilleBarType = GrilleBarTypes.Vertical Then
                                If barCL.DrawStartX + BarThickness > bar.DrawStartX And barCL.DrawStartX - BarThickness < bar.DrawStartX Then
                                    incorrectBar = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    ' Bars of any other type are never marked as duplicates, so they are added
                    ' here but ignored when positions are collected.
                    If incorrectBar = False Then
                        selectedFreeformObjects.Add(barCL)
                    End If
                End If
            Next


            Dim i As Integer = 1
            ' Both arrays are 1-based. Slot 0 holds 0 and each bar position goes to the next
            ' index, so UBound equals the number of bars of that type and is 0 when there are
            ' none.
            Dim basePtOfVertBars(0) As Single
            Dim basePtOfHorizBars(0) As Single
            Dim subScriptV As Integer = 1
            ReDim basePtOfHorizBars(0)
            ReDim basePtOfVertBars(0)
            For Each bar As GrilleBar In selectedFreeformObjects

                If bar.GrilleBarType = GrilleBarTypes.Horizontal Then
                    ' ReDim Preserve grows the array by one slot per bar and keeps the earlier
                    ' positions.
                    ReDim Preserve basePtOfHorizBars(i)
                    basePtOfHorizBars(i) = bar.DrawStartY

                    i = i + 1
                ElseIf bar.GrilleBarType = GrilleBarTypes.Vertical Then
                    ReDim Preserve basePtOfVertBars(subScriptV)
                    basePtOfVertBars(subScriptV) = bar.DrawStartX
                    subScriptV = subScriptV + 1
                End If
            Next


            ' Slot 0 is sorted along with the positions, so it stays first only while every
            ' position is zero or more. After sorting, index 1 holds the smallest DrawStartY or
            ' DrawStartX.
            Array.Sort(basePtOfHorizBars)
            Array.Sort(basePtOfVertBars)

            Dim dowidth As Single
            Dim doheight As Single
            Dim dostartx As Single
            Dim dostarty As Single

            'Grab outer coordinates of the DLO
            GetDOWidth(oGlass, Me.window, dostartx, dowidth, JoineryInfo)
            ' dostartx, dowidth, dostarty and doheight are used only by the Daylight Opening types
            ' below.
            GetDOHeight(oGlass, Me.window, dostarty, doheight, JoineryInfo)

            'Clear out and set up all of the vertical and horizontal questions
            i = 1
            ' Every consecutively numbered specify question is reset to -1 first, so any question
            ' beyond the values written by the chosen type ends at -1. The snapshot above was
            ' taken before this reset.
            While Not oGlass.Questions("Vertical Specify " & i) Is Nothing
                oGlass.Questions("Vertical Specify " & i).SetCurrentFloatValueAndAnsweredBy(-1, AnsweredBy.Program)
                i = i + 1
            End While
            i = 1
            While Not oGlass.Questions("Horizontal Specify " & i) Is Nothing
                oGlass.Questions("Horizontal Specify " & i).SetCurrentFloatValueAndAnsweredBy(-1, AnsweredBy.Program)
                i = i + 1
            End While

            Dim VertextoPassToQuestion As Integer
            Select Case CustomSpecifyType
                ' Absolute positions: each bar's DrawStartY or DrawStartX minus the unit's StartY
                ' or StartX.
                Case "CL Coordinates from OS Unit"

                    'Go through the CL coordinate list for the horizontal bars
                    'Use these to specify your horizontal sizes
                    For k As Integer = 1 To UBound(basePtOfHorizBars)
                        ' Bottom to Top keeps the sorted order. Otherwise the numbering is
                        ' reversed and bar k goes to question n + 1 - k, so with n = 3 the first
                        ' sorted bar goes to question 3 and the last to question 1.
                        If InStr(CustomSpecifyDirection, "Bottom to Top") > 0 Then
                            VertextoPassToQuestion = k
                        Else
                            VertextoPassToQuestion = UBound(basePtOfHorizBars) + 1 - k
                        End If
                        ' With a window StartY of 10, a bar at 34 is written as 24.
                        oGlass.Questions("Horizontal Specify " & VertextoPassToQuestion).SetCurrentFloatValueAndAnsweredBy(basePtOfHorizBars(k) - Me.window.StartY, AnsweredBy.Program)
                    Next

                    'Go through the CL coordinate list for the vertical bars
                    'Use these to specify your vertical sizes
                    For n As Integer = 1 To UBound(basePtOfVertBars)
                        ' Vertical bars are always numbered in sorted order, left to right.
                        oGlass.Questions("Vertical Specify " & n).SetCurrentFloatValueAndAnsweredBy(basePtOfVertBars(n) - Me.window.StartX, AnsweredBy.Program)
                    Next

                ' The same as the unit case, but measured from the glass StartY and StartX.
                Case "CL Coordinates from OS Glass (Baseline)"
                    'Go through the CL coordinate list for the horizontal bars
                    'Use these to specify your horizontal sizes
                    For k As Integer = 1 To UBound(basePtOfHorizBars)
                        If InStr(CustomSpecifyDirection, "Bottom to Top") > 0 Then
                            VertextoPassToQuestion = k
                        Else
                            VertextoPassToQuestion = UBound(basePtOfHorizBars) + 1 - k
                        End If

                        oGlass.Questions("Horizontal Specify " & VertextoPassToQuestion).SetCurrentFloatValueAndAnsweredBy(basePtOfHorizBars(k) - oGlass.StartY, AnsweredBy.Program)

                    Next

                    'Go through the CL coordinate list for the vertical bars
                    'Use these to specify your vertical sizes
                    For n As Integer = 1 To UBound(basePtOfVertBars)
                        oGlass.Questions("Vertical Specify " & n).SetCurrentFloatValueAndAnsweredBy(basePtOfVertBars(n) - oGlass.StartX, AnsweredBy.Program)
                    Next

                ' Continuous types write gaps instead of positions. The first gap runs from the
                ' reference edge to bar 1, the next ones from bar to bar, and the last from the
                ' final bar to the far edge, so n bars fill n + 1 questions. With StartY 0, a
                ' height of 48 and bars at 16 and 32, questions 1 to 3 get 16, 16 and 16.
                Case "CL Coordinates from OS Unit (Continuous)", "CL Coordinates from OS Glass (Continuous)"
                    Dim xCoordinate As Single
                    Dim yCoordinate As Single
                    Dim WidthToCalcFrom As Single
                    Dim HeightToCalcFrom As Single

                    ' The reference rectangle is the glass for the Glass type and the unit window
                    ' for the Unit type.
                    Select Case CustomSpecifyType
                        Case "CL Coordinates from OS Glass (Continuous)"
                            xCoordinate = oGlass.StartX
                            yCoordinate = oGlass.StartY
                            WidthToCalcFrom = oGlass.Width
                            HeightToCalcFrom = oGlass.Height
                        Case "CL Coordinates from OS Unit (Continuous)"
                            xCoordinate = Me.window.StartX
                            yCoordinate = Me.window.StartY
                            WidthToCalcFrom = Me.window.Width
                            HeightToCalcFrom = Me.window.Height
                    End Select
                    'Go through the CL coordinate list for the horizontal bars
                    'Use these to specify your horizontal sizes
                    For k As Integer = 1 To UBound(basePtOfHorizBars)
                        If InStr(CustomSpecifyDirection, "Bottom to Top") > 0 Then
                            VertextoPassToQuestion = k
                        Else
                            ' Reversed numbering uses n + 2 - k here because there are n + 1 gaps:
                            ' gap k goes to question n + 2 - k, leaving question 1 for the closing
                            ' gap.
                            VertextoPassToQuestion = UBound(basePtOfHorizBars) + 2 - k
                        End If

                        ' The first gap is measured from the reference edge, and each later gap
                        ' from the previous bar held in LastVertBarLoc.
                        If k = 1 Then
                            oGlass.Questions("Horizontal Specify " & VertextoPassToQuestion).SetCurrentFloatValueAndAnsweredBy(basePtOfHorizBars(k) - yCoordinate, AnsweredBy.Program)
                        Else
                            oGlass.Questions("Horizontal Specify " & VertextoPassToQuestion).SetCurrentFloatValueAndAnsweredBy(basePtOfHorizBars(k) - LastVertBarLoc, AnsweredBy.Program)
                        End If

                        ' On the last bar the closing gap to the far edge is written. It goes to
                        ' question n + 1 for Bottom to Top, or to question 1 when reversed, since
                        ' VertextoPassToQuestion is then 2.
                        If k = UBound(basePtOfHorizBars) Then
                            If InStr(CustomSpecifyDirection, "Bottom to Top") > 0 Then
                                oGlass.Questions("Horizontal Specify " & VertextoPassToQuestion + 1).SetCurrentFloatValueAndAnsweredBy(yCoordinate + HeightToCalcFrom - basePtOfHorizBars(k), AnsweredBy.Program)
                            Else
                                oGlass.Questions("Horizontal Specify " & VertextoPassToQuestion - 1).SetCurrentFloatValueAndAnsweredBy(yCoordinate + HeightToCalcFrom - basePtOfHorizBars(k), AnsweredBy.Program)
                            End If
                        End If
                        LastVertBarLoc = basePtOfHorizBars(k)
                    Next

                    'Go through the CL coordinate list for the vertical bars
                    'Use these to specify your vertical sizes
                    For LoopVar As Integer = 1 To UBound(basePtOfVertBars)
                        ' Vertical gaps mirror the horizontal ones, always left to right, with
                        ' VertBarFirstGap holding the previous bar's X.
                        VertextoPassToQuestion = LoopVar
                        If LoopVar = 1 Then
                            oGlass.Questions("Vertical Specify " & VertextoPassToQuestion).SetCurrentFloatValueAndAnsweredBy(basePtOfVertBars(LoopVar) - xCoordinate, AnsweredBy.Program)
                        Else
                            oGlass.Questions("Vertical Specify " & VertextoPassToQuestion).SetCurrentFloatValueAndAnsweredBy(basePtOfVertBars(LoopVar) - VertBarFirstGap, AnsweredBy.Program)
                        End If

                        ' The closing vertical gap always goes to question n + 1.
                        If LoopVar = UBound(basePtOfVertBars) Then
                            oGlass.Questions("Vertical Specify " & VertextoPassToQuestion + 1).SetCurrentFloatValueAndAnsweredBy(xCoordinate + WidthToCalcFrom - basePtOfVertBars(LoopVar), AnsweredBy.Program)
                        End If
                        VertBarFirstGap = basePtOfVertBars(LoopVar)
                    Next

                ' Daylight Opening types give clear glass sizes: gaps are measured from the DLO
                ' edges found above, less half the thickness of each bar next to them. With
                ' dostarty 0, doheight 40, bars at 10 and 30 and thickness 1, the questions get
                ' 9.5, 19 and 9.5, which together with the two bars make 40.
                Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"

                    'For Horizontal specify #1 - (height-dostarty)


                    Dim BarThicknesses() As Single = PopulateBarThicknesses(oGlass, JoineryInfo, "Horizontal", UBound(basePtOfHorizBars) - 1, BarThickness, Nothing)
                    'Go through the CL coordinate list for the horizontal bars
                    'Use these to specify your horizontal sizes
                    For k As Integer = 1 To UBound(basePtOfHorizBars)
                        ' Numbering follows the continuous case: n + 2 - k when reversed, with the
                        ' closing gap in question n + 1 or question 1.
                        If InStr(CustomSpecifyDirection, "Bottom to Top") > 0 Then
                            VertextoPassToQuestion = k
                        Else
                            VertextoPassToQuestion = UBound(basePtOfHorizBars) + 2 - k
                        End If

                        If k = 1 Then
                            ' For a Cross pattern the first gap written takes the Grille Bar
                            ' Spacing answer instead of a measured value. The closing gap below is
                            ' not written, so its question stays at -1.
                            If JoineryInfo.PatternType = PatternTypes.Cross Then
                                oGlass.Questions("Horizontal Specify " & VertextoPassToQuestion).SetCurrentFloatValueAndAnsweredBy(oGlass.Questions("Grille Bar Spacing").CurrentFloatValue, AnsweredBy.Program)
                            Else
                                ' BarThicknesses is indexed from 0 by bar, so bar k's thickness is
                                ' entry k - 1.
                                oGlass.Questions("Horizontal Specify " & VertextoPassToQuestion).SetCurrentFloatValueAndAnsweredBy(basePtOfHorizBars(k) - dostarty - BarThicknesses(k - 1) / 2, AnsweredBy.Program)
                            End If
                        Else
                            ' Between bars k - 1 and k, half of each bar's thickness comes off the
                            ' distance between their positions.
                            oGlass.Questions("Horizontal Specify " & VertextoPassToQuestion).SetCurrentFloatValueAndAnsweredBy(basePtOfHorizBars(k) - LastVertBarLoc - (BarThicknesses(k - 2) / 2 + BarThicknesses(k - 1) / 2), AnsweredBy.Program)
                        End If

                        If k = UBound(basePtOfHorizBars) AndAlso JoineryInfo.PatternType <> PatternTypes.Cross Then
                            If InStr(CustomSpecifyDirection, "Bottom to Top") > 0 Then
                                oGlass.Questions("Horizontal Specify " & VertextoPassToQuestion + 1).SetCurrentFloatValueAndAnsweredBy(dostarty + doheight - basePtOfHorizBars(k) - BarThicknesses(k - 1) / 2, AnsweredBy.Program)
                            Else
                                oGlass.Questions("Horizontal Specify " & VertextoPassToQuestion - 1).SetCurrentFloatValueAndAnsweredBy(dostarty + doheight - basePtOfHorizBars(k) - BarThicknesses(k - 1) / 2, AnsweredBy.Program)
                            End If
                        End If
                        LastVertBarLoc = basePtOfHorizBars(k)
                    Next

                    ' Thicknesses are fetched again for the vertical bars, reusing the same array
                    ' variable.
                    BarThicknesses = PopulateBarThicknesses(oGlass, JoineryInfo, "Vertical", UBound(basePtOfVertBars) - 1, BarThickness, Nothing)
                    'Go through the CL coordinate list for the vertical bars
                    'Use these to specify your vertical sizes

                    For LoopVar As Integer = 1 To UBound(basePtOfVertBars)
                        VertextoPassToQuestion = LoopVar
                        If LoopVar = 1 Then
                            ' Vertical daylight sizes use the same formula from dostartx across
                            ' dowidth, always left to right and with no Cross exception.
                            oGlass.Questions("Vertical Specify " & VertextoPassToQuestion).SetCurrentFloatValueAndAnsweredBy(basePtOfVertBars(LoopVar) - dostartx - BarThicknesses(LoopVar - 1) / 2, AnsweredBy.Program)
                        Else
                            oGlass.Questions("Vertical Specify " & VertextoPassToQuestion).SetCurrentFloatValueAndAnsweredBy(basePtOfVertBars(LoopVar) - VertBarFirstGap - (BarThicknesses(LoopVar - 2) / 2 + BarThicknesses(LoopVar - 1) / 2), AnsweredBy.Program)
                        End If

                        If LoopVar = UBound(basePtOfVertBars) Then
                            oGlass.Questions("Vertical Specify " & VertextoPassToQuestion + 1).SetCurrentFloatValueAndAnsweredBy(dostartx + dowidth - basePtOfVertBars(LoopVar) - BarThicknesses(LoopVar - 1) / 2, AnsweredBy.Program)
                        End If
                        VertBarFirstGap = basePtOfVertBars(LoopVar)
                    Next

                ' Pair types measure between bars mirrored about the middle: bar LoopVar and bar n
                ' + 1 - LoopVar. The outermost pair goes to the highest question, TheMiddle, and
                ' the innermost pair to question 1; an odd middle bar is left out, and questions
                ' above TheMiddle stay at -1. With five bars TheMiddle is 2, so bars 1 and 5 go to
                ' question 2 and bars 2 and 4 to question 1.
                Case "Hub(s) Width", "Outside to Outside"

                    Dim BarThicknesses() As Single
                    ' Hub(s) Width keeps this at 0, giving the plain distance between bar
                    ' positions. Outside to Outside adds half of each paired bar's thickness,
                    ' recalculated for each pair below.
                    Dim OutsideOutsideOffset = 0.0
                    If CustomSpecifyType = "Outside to Outside" Then
                        OutsideOutsideOffset = BarThickness
                    End If
                    Dim TheMiddle As Integer
                    If UBound(basePtOfVertBars) >= 1 Then
                        ' Parity test: n / 2 is a Double, so it equals its CInt only when n is
                        ' even. TheMiddle becomes n / 2 for even n and (n - 1) / 2 for odd n.
                        If UBound(basePtOfVertBars) / 2 = CInt(UBound(basePtOfVertBars) / 2) Then
                            TheMiddle = (UBound(basePtOfVertBars) / 2)
                        Else
                            TheMiddle = (UBound(basePtOfVertBars) - 1) / 2
                        End If

                        BarThicknesses = PopulateBarThicknesses(oGlass, JoineryInfo, "Vertical", UBound(basePtOfVertBars) - 1, BarThickness, Nothing)
                        'Go from the middle outwards and specify 
                        For LoopVar As Integer = 1 To TheMiddle
                            'Adjusting end insets point here.  
                            If CustomSpecifyType = "Outside to Outside" Then
                                ' Entries LoopVar - 1 and UBound - (LoopVar - 1) are the
                                ' thicknesses of the two bars being paired, working from the
                                ' outside in.
                                OutsideOutsideOffset = BarThicknesses(LoopVar - 1) / 2 + BarThicknesses(UBound(BarThicknesses) - (LoopVar - 1)) / 2
                            End If
                            oGlass.Questions("Vertical Specify " & (TheMiddle - (LoopVar - 1))).SetCurrentFloatValueAndAnsweredBy(basePtOfVertBars(UBound(basePtOfVertBars) - (LoopVar - 1)) - basePtOfVertBars(LoopVar) + OutsideOutsideOffset, AnsweredBy.Program)
                        Next
                    End If
                    ' Horizontal pairs use the same scheme and ignore Custom Specify Direction.
                    If UBound(basePtOfHorizBars) >= 1 Then
                        If UBound(basePtOfHorizBars) / 2 = CInt(UBound(basePtOfHorizBars) / 2) Then
                            TheMiddle = (UBound(basePtOfHorizBars) / 2)
                        Else
                            TheMiddle = (UBound(basePtOfHorizBars) - 1) / 2
                        End If
                        BarThicknesses = PopulateBarThicknesses(oGlass, JoineryInfo, "Horizontal", UBound(basePtOfHorizBars) - 1, BarThickness, Nothing)
                        For LoopVar As Integer = 1 To TheMiddle
                            If CustomSpecifyType = "Outside to Outside" Then
                                OutsideOutsideOffset = BarThicknesses(LoopVar - 1) / 2 + BarThicknesses(UBound(BarThicknesses) - (LoopVar - 1)) / 2
                            End If
                            oGlass.Questions("Horizontal Specify " & (TheMiddle - (LoopVar - 1))).SetCurrentFloatValueAndAnsweredBy(basePtOfHorizBars(UBound(basePtOfHorizBars) - (LoopVar - 1)) - basePtOfHorizBars(LoopVar) + OutsideOutsideOffset, AnsweredBy.Program)
                        Next
                    End If

            End Select

            ' A tolerance of zero or less is replaced by 1/32 in JoineryInfo itself, and this is
            ' not undone at the end.
            If JoineryInfo.RoundBarLocationsTolerance <= 0 Then
                JoineryInfo.RoundBarLocationsTolerance = 0.03125 'eGrilleXDefaultRoundedLocationTolerance 

            End If

            ' SpecifyChanged first sums the specify values that the rounding branches visit. The
            ' remainder step below then turns it into the amount still missing from the overall
            ' width or height.
            Dim SpecifyChanged As Single = 0.0




            'If X Locations are from Glass, check for changes.
            If JoineryInfo.RoundBarXLocationsfromGlass = True Then
                '2/22/08 - handle round bar locations
                Dim counter As Integer = 1
                ' A vertical value marked as changed by hand (Vertical Changed n is True) turns
                ' off glass-based X rounding in JoineryInfo so the loop below runs. That change is
                ' not restored at the end.
                While Not oGlass.Questions("Vertical Changed " & counter) Is Nothing
                    If oGlass.Questions("Vertical Changed " & counter).CurrentStringValue = "True" Then
                        JoineryInfo.RoundBarXLocationsfromGlass = False
                        Exit While
                    End If
                    counter = counter + 1
                End While
            End If

            'Now just deal with the bar locations from Unit/DLO
            If JoineryInfo.RoundBarXLocationsfromGlass = False Then
                Dim counter As Integer = 1
                ' Every existing vertical question is visited, but only visible ones are rounded
                ' and summed; hidden ones are skipped without ending the loop.
                While Not oGlass.Questions("Vertical Specify " & counter) Is Nothing
                    If Not oGlass.Questions("Vertical Specify " & counter) Is Nothing Then
                        If oGlass.Questions("Vertical Specify " & counter).Visible Then
                            ' The tolerance is read in three ways. If CInt of it is above zero (a
                            ' tolerance over 0.5, since CInt(0.5) is 0), it is a count of decimal
                            ' places. Otherwise ToEvenHoles rounds every value and RoundableOnly
                            ' rounds only values not marked changed, both through RoundNearest
                            ' with the tolerance. The 1/32 default gives CInt 0, so the
                            ' decimal-place count is never used by default.
                            If CInt(JoineryInfo.RoundBarLocationsTolerance) > 0 Then
                                '1/22/6 BUG 7856 do only if decimal position is there
                                Dim cs As String
                                ' Only values whose text contains a decimal point are touched. The
                                ' value is rounded to one more place than the count, then the text
                                ' is cut at the count, so with a count of 2, 12.3456 becomes
                                ' 12.346 and then 12.34.
                                If InStr(CStr(oGlass.Questions("Vertical Specify " & counter).CurrentFloatValue), ".") > 0 Then
                                    cs = CStr(oGlass.Questions("Vertical Specify " & counter).CurrentFloatValue)
                                    cs = CStr(Math.Round(CSng(cs), CInt(JoineryInfo.RoundBarLocationsTolerance) + 1))
                                    If InStr(cs, ".") > 0 Then
                                        oGlass.Questions("Vertical Specify " & counter).SetCurrentFloatValueAndAnsweredBy(CSng(Mid(cs, 1, InStr(cs, ".") + CInt(JoineryInfo.RoundBarLocationsTolerance))), AnsweredBy.Program)
                                    Else
                                        oGlass.Questions("Vertical Specify " & counter).SetCurrentFloatValueAndAnsweredBy(CSng(cs), AnsweredBy.Program)
                                    End If
                                End If

                                ' Each branch adds the final value to SpecifyChanged; values that
                                ' RoundableOnly leaves unrounded still count.
                                SpecifyChanged = SpecifyChanged + oGlass.Questions("Vertical Specify " & counter).CurrentFloatValue
                            ElseIf JoineryInfo.CustomSpecifyRounding = BasePatternLibrary.RoundEnum.ToEvenHoles Then
                                oGlass.Questions("Vertical Specify " & counter).SetCurrentFloatValueAndAnsweredBy(PatternLibrary.RoundNearest(oGlass.Questions("Vertical Specify " & counter).CurrentFloatValue, JoineryInfo.RoundBarLocationsTolerance), AnsweredBy.Program)
                                SpecifyChanged = SpecifyChanged + oGlass.Questions("Vertical Specify " & counter).CurrentFloatValue
                            ElseIf JoineryInfo.CustomSpecifyRounding = BasePatternLibrary.RoundEnum.RoundableOnly Then
                                '7/29/05 using bug 6609 treat all as vertical()
                                '4/15/10 Bug 9964 Check to see if they were manually changed first and then round those that were not manually changed
                                If UCase(oGlass.Questions("Vertical Changed " & counter).CurrentStringValue) = UCase("False") Then
                                    ' RoundableOnly compares Vertical Changed n with False
                                    ' ignoring case, so values changed by hand keep their exact
                                    ' figures.
                                    oGlass.Questions("Vertical Specify " & counter).SetCurrentFloatValueAndAnsweredBy(PatternLibrary.RoundNearest(oGlass.Questions("Vertical Specify " & counter).CurrentFloatValue, JoineryInfo.RoundBarLocationsTolerance), AnsweredBy.Program)
                                End If
                                SpecifyChanged = SpecifyChanged + oGlass.Questions("Vertical Specify " & counter).CurrentFloatValue
                            End If

                        End If
                    End If
                    counter = counter + 1
                End While


            End If
            ' Remainder handling runs only when the decimal-place branch was not used, and only
            ' for the continuous types, whose gaps span the full reference width and height.
            If CInt(JoineryInfo.RoundBarLocationsTolerance) = 0 Then
                'Bug 5915 as recommended we only need to do those if round to even holes is checked off.
                Select Case CustomSpecifyType
                    Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"

                        ' A zero sum, as when the rounding loop was skipped or no branch matched,
                        ' skips the adjustment.
                        If SpecifyChanged > 0 Then
                            '2/21/09 - Bug #8584 - need to handle offsets and use bar centers not glass edges
                            Select Case CustomSpecifyType
                                Case "CL Coordinates from OS Glass (Continuous)"
                                    ' The total minus the summed gaps is the remainder; for gaps
                                    ' adding to 48.1 on a width of 48 it is -0.1.
                                    SpecifyChanged = oGlass.Width - SpecifyChanged
                                Case "CL Coordinates from OS Unit (Continuous)"
                                    SpecifyChanged = Me.window.Width - SpecifyChanged
                            End Select
                            Dim lastPos As Integer
                            ' lastPos is the question holding the last gap: Number Wide, plus one
                            ' with a DormerCenter reference.
                            If JoineryInfo.WideHighReference = BasePatternLibrary.WideHighReference.DormerCenter Then
                                lastPos = oGlass.Questions("Number Wide").CurrentFloatValue + 1
                            Else
                                lastPos = oGlass.Questions("Number Wide").CurrentFloatValue
                            End If
                            '10/14/10 - Bug #7239 - don't change the already customized questions when in RoundEndPos mode
                            If (oGlass.Questions("Vertical Changed 1").CurrentStringValue = "True" And oGlass.Questions("Vertical Changed " & lastPos).CurrentStringValue = "True" And Not JoineryInfo.CustomSpecifyRounding = BasePatternLibrary.RoundEnum.ToEvenHoles) Then
                                ' Both end gaps were changed by hand, so the remainder is shared
                                ' equally among all gaps from 1 to lastPos not marked changed.
                                ' Nothing moves if every gap is marked.
                                Dim NonCustomSpecifiedBars As Integer = 0
                                For LoopVar As Integer = 1 To lastPos
                                    If oGlass.Questions("Vertical Changed " & LoopVar).CurrentStringValue <> "True" Then
                                        NonCustomSpecifiedBars = NonCustomSpecifiedBars + 1
                                    End If
                                Next
                                'Prevent division by zero error in RTM
                                If NonCustomSpecifiedBars > 0 Then
                                    SpecifyChanged = SpecifyChanged / (NonCustomSpecifiedBars)
                                    For LoopVar As Integer = 1 To lastPos
                                        If oGlass.Questions("Vertical Changed " & LoopVar).CurrentStringValue <> "True" Then
                                            oGlass.Questions("Vertical Specify " & LoopVar).CurrentFloatValue = oGlass.Questions("Vertical Specify " & LoopVar).CurrentFloatValue + SpecifyChanged
                                        End If
                                    Next
                                End If

                                '10/15/10 - Bug #7239 - change the 1st or last unchanged question appropriately when in RoundEndPos mode
                            ElseIf (oGlass.Questions("Vertical Changed 1").CurrentStringValue = "True" Or oGlass.Questions("Vertical Changed " & lastPos).CurrentStringValue = "True") And Not JoineryInfo.CustomSpecifyRounding = BasePatternLibrary.RoundEnum.ToEvenHoles Then
                                ' Only one end gap was changed by hand, so the whole remainder
                                ' goes to the other end gap.
                                If oGlass.Questions("Vertical Changed 1").CurrentStringValue = "True" Then
                                    oGlass.Questions("Vertical Specify " & lastPos).CurrentFloatValue = oGlass.Questions("Vertical Specify " & lastPos).CurrentFloatValue + SpecifyChanged
                                Else
                                    oGlass.Questions("Vertical Specify 1").CurrentFloatValue = oGlass.Questions("Vertical Specify 1").CurrentFloatValue + SpecifyChanged
                                End If
                            Else
                                ' Neither end was changed, or ToEvenHoles rounding is on, so the
                                ' remainder is split half to the first gap and half to the last.
                                ' With rounded gaps of 16.1, 16 and 16 on a width of 48, questions
                                ' 1 and 3 each get -0.05, giving 16.05, 16 and 15.95.
                                oGlass.Questions("Vertical Specify 1").CurrentFloatValue = oGlass.Questions("Vertical Specify 1").CurrentFloatValue + SpecifyChanged / 2
                                oGlass.Questions("Vertical Specify " & lastPos).CurrentFloatValue = oGlass.Questions("Vertical Specify " & lastPos).CurrentFloatValue + SpecifyChanged / 2
                            End If
                        End If
                End Select
            End If

            'If Y Locations are from Glass, check for changes.
            SpecifyChanged = 0.0
            ' The vertical steps repeat here for horizontal values, using the Horizontal Changed
            ' flags, Number High and the height.
            If JoineryInfo.RoundBarYLocationsfromGlass = True Then
                Dim counter As Integer = 1
                While Not oGlass.Questions("Horizontal Changed " & counter) Is Nothing
                    If oGlass.Questions("Horizontal Changed " & counter).CurrentStringValue = "True" Then
                        JoineryInfo.RoundBarYLocationsfromGlass = False
                        Exit While
                    End If
                    counter = counter + 1
                End While
            End If

            'Now just deal with the bar locations from Unit/DLO
            If JoineryInfo.RoundBarYLocationsfromGlass = False Then
                Dim counter As Integer = 1
                While Not oGlass.Questions("Horizontal Specify " & counter) Is Nothing
                    ' Unlike the vertical loop, the first hidden horizontal question ends this
                    ' loop, so later questions are neither rounded nor summed.
                    If oGlass.Questions("Horizontal Specify " & counter) Is Nothing OrElse oGlass.Questions("Horizontal Specify " & counter).Visible = False Then
                        Exit While
                    End If

                    If CInt(JoineryInfo.RoundBarLocationsTolerance) > 0 Then
                        ' The same decimal-place cut as in the vertical case, here through
                        ' implicit conversions between the Single value and the string C1.
                        If InStr(oGlass.Questions("Horizontal Specify " & counter).CurrentFloatValue, ".") > 0 Then
                            Dim C1 As String
                            C1 = oGlass.Questions("Horizontal Specify " & counter).CurrentFloatValue
                            C1 = Math.Round(CSng(C1), CInt(JoineryInfo.RoundBarLocationsTolerance) + 1)
                            If InStr(C1, ".") > 0 Then
                                oGlass.Questions("Horizontal Specify " & counter).SetCurrentFloatValueAndAnsweredBy(CSng(Mid(C1, 1, InStr(C1, ".") + CInt(JoineryInfo.RoundBarLocationsTolerance))), AnsweredBy.Program)
                            Else
                                oGlass.Questions("Horizontal Specify " & counter).SetCurrentFloatValueAndAnsweredBy(CSng(C1), AnsweredBy.Program)
                            End If
                        End If
                        SpecifyChanged = SpecifyChanged + oGlass.Questions("Horizontal Specify " & counter).CurrentFloatValue
                    ElseIf JoineryInfo.CustomSpecifyRounding = BasePatternLibrary.RoundEnum.ToEvenHoles Then
                        oGlass.Questions("Horizontal Specify " & counter).SetCurrentFloatValueAndAnsweredBy(PatternLibrary.RoundNearest(oGlass.Questions("Horizontal Specify " & counter).CurrentFloatValue, JoineryInfo.RoundBarLocationsTolerance), AnsweredBy.Program)
                        SpecifyChanged = SpecifyChanged + oGlass.Questions("Horizontal Specify " & counter).CurrentFloatValue
                    ElseIf JoineryInfo.CustomSpecifyRounding = BasePatternLibrary.RoundEnum.RoundableOnly Then
                        'Bug 5915 
                        '4/15/10 Bug 9964 Check to see if they were manually changed first and then round those that were not manually changed
                        If UCase(oGlass.Questions("Horizontal Changed " & counter).CurrentStringValue) = UCase("False") Then
                            oGlass.Questions("Horizontal Specify " & counter).SetCurrentFloatValueAndAnsweredBy(PatternLibrary.RoundNearest(oGlass.Questions("Horizontal Specify " & counter).CurrentFloatValue, JoineryInfo.RoundBarLocationsTolerance), AnsweredBy.Program)
                        End If
                        SpecifyChanged = SpecifyChanged + oGlass.Questions("Horizontal Specify " & counter).CurrentFloatValue
                    End If

                    counter = counter + 1
                End While
            End If


            ' Remainder for the continuous types, split as for the verticals but against the glass
            ' or window height and Number High.
            If CInt(JoineryInfo.RoundBarLocationsTolerance) = 0 Then
                'Bug 5915 as recommended we only need to do those if round to even holes is checked off.
                Select Case CustomSpecifyType
                    Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"

                        If SpecifyChanged > 0 Then
                            '2/21/09 - Bug #8584 - need to handle offsets and use bar centers not glass edges
                            Select Case CustomSpecifyType
                                Case "CL Coordinates from OS Glass (Continuous)"
                                    SpecifyChanged = oGlass.Height - SpecifyChanged
                                Case "CL Coordinates from OS Unit (Continuous)"
                                    SpecifyChanged = Me.window.Height - SpecifyChanged
                            End Select
                            Dim lastPos As Integer
                            If JoineryInfo.WideHighReference = BasePatternLibrary.WideHighReference.DormerCenter Then
                                lastPos = oGlass.Questions("Number High").CurrentFloatValue + 1
                            Else
                                lastPos = oGlass.Questions("Number High").CurrentFloatValue
                            End If
                            '10/14/10 - Bug #7239 - don't change the already customized questions when in RoundEndPos mode
                            If oGlass.Questions("Horizontal Changed 1").CurrentStringValue = "True" And oGlass.Questions("Horizontal Changed " & lastPos).CurrentStringValue = "True" And Not JoineryInfo.CustomSpecifyRounding = BasePatternLibrary.RoundEnum.ToEvenHoles Then
                                Dim NonCustomSpecifiedBars As Integer = 0
                                For LoopVar As Integer = 1 To lastPos
                                    If oGlass.Questions("Horizontal Changed " & LoopVar).CurrentStringValue <> "True" Then
                                        NonCustomSpecifiedBars = NonCustomSpecifiedBars + 1
                                    End If
                                Next
                                If NonCustomSpecifiedBars > 0 Then
                                    SpecifyChanged = SpecifyChanged / (NonCustomSpecifiedBars)
                                    For LoopVar As Integer = 1 To lastPos
                                        If oGlass.Questions("Horizontal Changed " & LoopVar).CurrentStringValue <> "True" Then
                                            oGlass.Questions("Horizontal Specify " & LoopVar).CurrentFloatValue = oGlass.Questions("Horizontal Specify " & LoopVar).CurrentFloatValue + SpecifyChanged
                                        End If
                                    Next
                                End If
                                '10/15/10 - Bug #7239 - change the 1st or last unchanged question appropriately when in RoundEndPos mode
                            ElseIf (oGlass.Questions("Horizontal Changed 1").CurrentStringValue = "True" Or oGlass.Questions("Horizontal Changed " & lastPos).CurrentStringValue = "True") And Not JoineryInfo.CustomSpecifyRounding = BasePatternLibrary.RoundEnum.ToEvenHoles Then
                                If oGlass.Questions("Horizontal Changed 1").CurrentStringValue = "True" Then
                                    oGlass.Questions("Horizontal Specify " & lastPos).CurrentFloatValue = oGlass.Questions("Horizontal Specify " & lastPos).CurrentFloatValue + SpecifyChanged
                                Else
                                    oGlass.Questions("Horizontal Specify 1").CurrentFloatValue = oGlass.Questions("Horizontal Specify 1").CurrentFloatValue + SpecifyChanged
                                End If
                            Else
                                oGlass.Questions("Horizontal Specify 1").CurrentFloatValue = oGlass.Questions("Horizontal Specify 1").CurrentFloatValue + SpecifyChanged / 2
                                oGlass.Questions("Horizontal Specify " & lastPos).CurrentFloatValue = oGlass.Questions("Horizontal Specify " & lastPos).CurrentFloatValue + SpecifyChanged / 2
                            End If
                        End If
                End Select
            End If
        End If


        ' Flags brought-through horizontal values that moved by 1/128 or more from the snapshot.
        ' List item sing2 is compared with question sing2 + 1, so the first snapshot value and
        ' question 1 are never checked.
        If HorizBarAlready = True Then
            sing2 = 1
            While sing2 <= (alSpecVals.Count - 1)
                q = oGlass.Questions("Horizontal Specify " & sing2 + 1)
                If Not (q Is Nothing) Then
                    If Math.Abs(q.CurrentFloatValue - alSpecVals.Item(sing2)) >= 0.0078125 Then
                        q = oGlass.Questions("Horizontal Changed " & sing2 + 1)
                        If Not q Is Nothing Then
                            ' A flag is set only when the Changed question exists, and it is never
                            ' set back to False here.
                            q.SetCurrentStringValueAndAnsweredBy("True", 1)
                        End If
                    End If
                End If
                sing2 = sing2 + 1
            End While
        End If

        ' The same check for vertical values and the Vertical Changed flags.
        If VertBarAlready = True Then
            sing3 = 1
            While sing3 <= (alSpecValsdtl.Count - 1)
                q = oGlass.Questions("Vertical Specify " & sing3 + 1)
                If Not (q Is Nothing) Then
                    If Math.Abs(q.CurrentFloatValue - alSpecValsdtl.Item(sing3)) >= 0.0078125 Then
                        q = oGlass.Questions("Vertical Changed " & sing3 + 1)
                        If Not q Is Nothing Then
                            q.SetCurrentStringValueAndAnsweredBy("True", 1)
                        End If
                    End If
                End If
                sing3 = sing3 + 1
            End While
        End If

        ' Puts back the division start point and offsets overridden at the top, so the true-DLO
        ' settings apply only within this call.
        If TreatJoineriesAsDirectlyAbutting Then
            JoineryInfo.DivisionStartPoint = localDivisionStartPoint
            JoineryInfo.LightSpeed_HeadOffset = localLightSpeed_HeadOffset
            JoineryInfo.LightSpeed_LeftOffset = localLightSpeed_LeftOffset
            JoineryInfo.LightSpeed_SillOffset = localLightSpeed_SillOffset
            JoineryInfo.LightSpeed_RightOffset = localLightSpeed_RightOffset
        End If

    End Sub

End Class
