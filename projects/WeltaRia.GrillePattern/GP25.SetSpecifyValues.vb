' Recomputes the numbered "Horizontal Specify" and "Vertical Specify" questions of one glass from
' the grille bars drawn inside its daylight opening, in the measuring convention chosen by "Custom
' Specify Type". SetSpecifyValues first snapshots the positive specify values when the matching
' bring-through question allows it. It then keeps the bars whose midpoints fall inside the
' opening, drops near-duplicates and sorts their positions, resets every specify question to -1,
' and writes new values for the selected mode. Next it rounds the values; in the two continuous
' modes it spreads the rounding remainder over the end spaces. Last, it compares the results with
' the snapshot and sets the matching "Changed" questions. GrilleBars must already hold current
' draw coordinates, and the method may rewrite JoineryI's rounding tolerance and round-from-glass
' flags.
Partial Public Class GP25
    Inherits clsGrillePattern

    ''' <summary>
    ''' Works entirely by side effect on oGlass.Questions and JoineryI, reading bar positions from
    ''' GrilleBars and the unit from window; questions are looked up by name and a missing one comes
    ''' back as Nothing, which the loops below use as their end marker.
    ''' </summary>
    Private Sub SetSpecifyValues(ByVal oGlass As Glass)
        Dim fltWidth As Single
        Dim fltLeft As Single
        Dim fltHeight As Single
        Dim fltTop As Single
        ' Default bar thickness, used as the tolerance for treating two bars as duplicates and
        ' passed to PopulateBarThicknesses as the per-bar default.
        Dim fltBarThickness As Single = Grilleapp.BarThickness
        ' Filled by PopulateBarThicknesses with zero-based per-bar thicknesses, so bar intM
        ' (1-based below) reads index intM - 1.
        Dim arrBarThicknesses() As Single = Nothing
        Dim fltTotalBarThickness As Single = 0
        ' Snapshots of the specify values before recomputation, compared at the end to decide
        ' which "Changed" flags to set.
        Dim arrHSpecify As New System.Collections.Generic.List(Of Single)
        Dim arrVSpecify As New System.Collections.Generic.List(Of Single)
        Dim blnContinueVSpec As Boolean = False
        ' A hidden bring-through question still counts for glasses other than glass(0) when
        ' JoineryI.AllDOsSame is set, so later glasses follow the first one.
        Dim oQNew As Question = oGlass.Questions("Bring Vertical Bars Through")
        If Not oQNew Is Nothing Then
            If (oQNew.CurrentStringValue = "Yes" Or oQNew.CurrentStringValue = "Custom Aligned") AndAlso _
                (oQNew.Visible Or (JoineryI.AllDOsSame And Not oGlass Is glass(0))) Then
                blnContinueVSpec = True
            End If
        End If

        Dim blnContinueHSpec As Boolean = False
        oQNew = oGlass.Questions("Bring Horizontal Bars Through")
        If Not oQNew Is Nothing Then
            If (oQNew.CurrentStringValue = "Yes" Or oQNew.CurrentStringValue = "Custom Aligned") AndAlso _
                (oQNew.Visible Or (JoineryI.AllDOsSame And Not oGlass Is glass(0))) Then
                blnContinueHSpec = True
            End If
        End If

        Dim intSpec As Integer
        ' Questions are numbered from 1 without gaps, and the loop stops at the first missing
        ' number; only positive values are captured, so -1 placeholders stay out of the snapshot.
        If blnContinueHSpec Then
            intSpec = 1
            Do Until oGlass.Questions("Horizontal Specify " & intSpec) Is Nothing
                If oGlass.Questions("Horizontal Specify " & intSpec).CurrentFloatValue > 0 Then _
                arrHSpecify.Add(oGlass.Questions("Horizontal Specify " & intSpec).CurrentFloatValue)
                intSpec = intSpec + 1
            Loop
        End If

        If blnContinueVSpec Then
            intSpec = 1
            Do Until oGlass.Questions("Vertical Specify " & intSpec) Is Nothing
                If oGlass.Questions("Vertical Specify " & intSpec).CurrentFloatValue > 0 Then _
                arrVSpecify.Add(oGlass.Questions("Vertical Specify " & intSpec).CurrentFloatValue)
                intSpec = intSpec + 1
            Loop
        End If

        ' Nothing is recomputed unless this glass has a "Custom Specify Type" question; without it
        ' only the change check at the end runs, and it then compares each value with itself.
        If Not oGlass.Questions("Custom Specify Type") Is Nothing Then
            Dim strSpecifyType As String = oGlass.Questions("Custom Specify Type").CurrentStringValue
            Dim strSpecifyDirection As String
            If Not oGlass.Questions("Custom Specify Direction") Is Nothing Then
                strSpecifyDirection = oGlass.Questions("Custom Specify Direction").CurrentStringValue
            Else
                ' With no direction question, the default measures horizontals from the bottom up,
                ' except when the type name itself asks for top to bottom.
                strSpecifyDirection = "Left to Right, Bottom to Top"
                If strSpecifyType = "Daylight Opening (Left to Right, Top to Bottom)" Then strSpecifyDirection = "Left to Right, Top to Bottom"
            End If
            Dim ctlGrilleBar As GrilleBar
            Dim ctlGrilleBar2 As GrilleBar
            Dim blnDupeBar As Boolean
            Dim fltMidPointX As Single
            Dim fltMidPointY As Single

            Dim collOrderedGrilleBars As New GrilleBarList

            ' Only bars whose midpoint lies strictly inside the daylight opening rectangle belong
            ' to this glass; a bar ending exactly on an edge has its midpoint inside as long as
            ' its centre is.
            For Each ctlGrilleBar In GrilleBars
                fltMidPointX = ctlGrilleBar.DrawStartX + ((ctlGrilleBar.DrawEndX - ctlGrilleBar.DrawStartX) / 2)
                fltMidPointY = ctlGrilleBar.DrawStartY + ((ctlGrilleBar.DrawEndY - ctlGrilleBar.DrawStartY) / 2)
                If fltMidPointX > oGlass.DOStartX And fltMidPointX < (oGlass.DOStartX + oGlass.DOWidth) And _
                fltMidPointY > oGlass.DOStartY And fltMidPointY < (oGlass.DOStartY + oGlass.DOHeight) Then

                    ' A bar counts as a duplicate when an already kept bar of the same orientation
                    ' starts within one bar thickness of it; e.g. with thickness 0.75 and a kept
                    ' bar at Y=10, a bar at 10.5 is dropped but one at 10.75 is kept because 10.75
                    ' - 0.75 is not below 10.
                    blnDupeBar = False
                    For Each ctlGrilleBar2 In collOrderedGrilleBars
                        If ctlGrilleBar2.GrilleBarType = ctlGrilleBar.GrilleBarType Then
                            If ctlGrilleBar.GrilleBarType = GrilleBarTypes.Horizontal Then
                                If ctlGrilleBar.DrawStartY + fltBarThickness > ctlGrilleBar2.DrawStartY And _
                                        ctlGrilleBar.DrawStartY - fltBarThickness < ctlGrilleBar2.DrawStartY Then
                                    blnDupeBar = True
                                    Exit For
                                End If
                            ElseIf ctlGrilleBar.GrilleBarType = GrilleBarTypes.Vertical Then
                                If ctlGrilleBar.DrawStartX + fltBarThickness > ctlGrilleBar2.DrawStartX And _
                                        ctlGrilleBar.DrawStartX - fltBarThickness < ctlGrilleBar2.DrawStartX Then
                                    blnDupeBar = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next

                    ' The first bar met at a position wins, so GrilleBars order decides which
                    ' duplicate survives.
                    If Not blnDupeBar Then collOrderedGrilleBars.Add(ctlGrilleBar)

                End If
            Next

            ' intX indexes the horizontal array and intY the vertical one; both start at 1 because
            ' slot 0 is left at zero.
            Dim intX As Integer = 1
            Dim intY As Integer = 1
            ' Slot 0 is an unused zero placeholder and every loop below reads from index 1, so
            ' UBound of each array equals the number of kept bars of that orientation.
            Dim sngGrilleBarHStartY(0) As Single
            Dim sngGrilleBarVStartX(0) As Single

            For Each ctlGrilleBar In collOrderedGrilleBars
                If ctlGrilleBar.GrilleBarType = GrilleBarTypes.Horizontal Then
                    ReDim Preserve sngGrilleBarHStartY(intX)
                    sngGrilleBarHStartY(intX) = ctlGrilleBar.DrawStartY
                    intX = intX + 1
                ElseIf ctlGrilleBar.GrilleBarType = GrilleBarTypes.Vertical Then
                    ReDim Preserve sngGrilleBarVStartX(intY)
                    sngGrilleBarVStartX(intY) = ctlGrilleBar.DrawStartX
                    intY = intY + 1
                End If
            Next


            ' Sorting covers slot 0 too; the zero placeholder stays first only while every bar
            ' coordinate is zero or greater.
            Array.Sort(sngGrilleBarHStartY)
            Array.Sort(sngGrilleBarVStartX)

            ' These fill fltLeft, fltWidth, fltTop and fltHeight, which only the Daylight Opening
            ' case reads.
            GetDOWidth(oGlass, window, fltLeft, fltWidth, JoineryI)
            GetDOHeight(oGlass, window, fltTop, fltHeight, JoineryI)

            ' Every specify question is reset to -1 first, so entries beyond the count the chosen
            ' mode writes end up at -1.
            intSpec = 1
            Do Until oGlass.Questions("Vertical Specify " & intSpec) Is Nothing
                oGlass.Questions("Vertical Specify " & intSpec).CurrentFloatValue = -1
                intSpec = intSpec + 1
            Loop

            intSpec = 1
            Do Until oGlass.Questions("Horizontal Specify " & intSpec) Is Nothing
                oGlass.Questions("Horizontal Specify " & intSpec).CurrentFloatValue = -1
                intSpec = intSpec + 1
            Loop

            Dim intM As Integer

            Dim sngYPrevious As Single
            Dim fltXPrevious As Single
            Dim intU As Integer

            Dim lStartY As Single 'window cl
            Dim lStartX As Single 'window cl
            Dim lWidth As Single 'window cl
            Dim lHeight As Single 'window cl

            'Capture the Starting X, Starting Y, Width, Height
            'both for the specification topic and for the rest of glass stuff
            Select Case strSpecifyType
                ' Each centreline is measured from the unit edge; e.g. window.StartY=0, Height=40
                ' and bars at 10 and 25 give Specify 1=10 and 2=25 bottom to top, and otherwise
                ' Specify 1=40-25=15 and 2=40-10=30, numbered in reverse.
                Case "CL Coordinates from OS Unit"
                    For intM = 1 To UBound(sngGrilleBarHStartY)
                        If InStr(strSpecifyDirection, "Bottom to Top") > 0 Then
                            intU = intM
                            oGlass.Questions("Horizontal Specify " & intU).CurrentFloatValue = sngGrilleBarHStartY(intM) - window.StartY
                        Else
                            intU = UBound(sngGrilleBarHStartY) + 1 - intM
                            oGlass.Questions("Horizontal Specify " & intU).CurrentFloatValue = window.StartY + window.Height - sngGrilleBarHStartY(intM)
                        End If
                    Next
                    ' Vertical centrelines are numbered left to right in every mode;
                    ' strSpecifyDirection only affects horizontals.
                    For intM = 1 To UBound(sngGrilleBarVStartX)
                        oGlass.Questions("Vertical Specify " & intM).CurrentFloatValue = sngGrilleBarVStartX(intM) - window.StartX
                    Next
                ' Same as the unit case, with the glass's own start and height as the reference
                ' edges.
                Case "CL Coordinates from OS Glass (Baseline)"
                    For intM = 1 To UBound(sngGrilleBarHStartY)
                        If InStr(strSpecifyDirection, "Bottom to Top") > 0 Then
                            intU = intM
                            oGlass.Questions("Horizontal Specify " & intU).CurrentFloatValue = sngGrilleBarHStartY(intM) - oGlass.StartY
                        Else
                            intU = UBound(sngGrilleBarHStartY) + 1 - intM
                            oGlass.Questions("Horizontal Specify " & intU).CurrentFloatValue = oGlass.StartY + oGlass.Height - sngGrilleBarHStartY(intM)
                        End If
                    Next
                    For intM = 1 To UBound(sngGrilleBarVStartX)
                        oGlass.Questions("Vertical Specify " & intM).CurrentFloatValue = sngGrilleBarVStartX(intM) - oGlass.StartX
                    Next
                Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"

                    ' lStartX, lStartY, lWidth and lHeight pick the reference rectangle, so the
                    ' loops below serve both continuous types.
                    Select Case strSpecifyType
                        Case "CL Coordinates from OS Glass (Continuous)"
                            lStartX = oGlass.StartX
                            lStartY = oGlass.StartY
                            lWidth = oGlass.Width
                            lHeight = oGlass.Height
                        Case "CL Coordinates from OS Unit (Continuous)"
                            lStartX = window.StartX
                            lStartY = window.StartY
                            lWidth = window.Width
                            lHeight = window.Height
                    End Select

                    Dim sngPreviousY As Single

                    ' Writes the gaps between successive centrelines plus the final gap to the far
                    ' edge, so n bars give n+1 values; the reversed index UBound+2-intM leaves
                    ' room for that extra value at number 1.
                    For intM = 1 To UBound(sngGrilleBarHStartY)
                        If InStr(strSpecifyDirection, "Bottom to Top") > 0 Then
                            intU = intM
                        Else
                            intU = UBound(sngGrilleBarHStartY) + 2 - intM
                        End If
                        ' Worked case with lStartY=0, lHeight=40 and bars at 10 and 25: bottom to
                        ' top gives Specify 1=10, 2=15, 3=15; top to bottom gives 3=10, 2=15,
                        ' 1=15.
                        If intM = 1 Then
                            oGlass.Questions("Horizontal Specify " & intU).CurrentFloatValue = sngGrilleBarHStartY(intM) - lStartY
                        Else
                            oGlass.Questions("Horizontal Specify " & intU).CurrentFloatValue = sngGrilleBarHStartY(intM) - sngPreviousY
                        End If
                        ' After the last bar the closing gap goes one past it in the chosen
                        ' direction: intU + 1 bottom to top, or intU - 1 (which is 1) in reverse.
                        If intM = UBound(sngGrilleBarHStartY) Then
                            If InStr(strSpecifyDirection, "Bottom to Top") > 0 Then
                                oGlass.Questions("Horizontal Specify " & intU + 1).CurrentFloatValue = lStartY + lHeight - sngGrilleBarHStartY(intM)
                            Else
                                oGlass.Questions("Horizontal Specify " & intU - 1).CurrentFloatValue = lStartY + lHeight - sngGrilleBarHStartY(intM)
                            End If
                        End If
                        ' Kept for the next pass, which measures from this centreline rather than
                        ' from the edge.
                        sngPreviousY = sngGrilleBarHStartY(intM)
                    Next

                    Dim fltPreviousX As Single

                    ' Verticals use the same gap scheme, numbered left to right, with the closing
                    ' gap at number n+1.
                    For intM = 1 To UBound(sngGrilleBarVStartX)
                        intU = intM
                        If intM = 1 Then
                            oGlass.Questions("Vertical Specify " & intU).CurrentFloatValue = sngGrilleBarVStartX(intM) - lStartX
                        Else
                            oGlass.Questions("Vertical Specify " & intU).CurrentFloatValue = sngGrilleBarVStartX(intM) - fltPreviousX
                        End If
                        If intM = UBound(sngGrilleBarVStartX) Then
                            oGlass.Questions("Vertical Specify " & intU + 1).CurrentFloatValue = lStartX + lWidth - sngGrilleBarVStartX(intM)
                        End If
                        fltPreviousX = sngGrilleBarVStartX(intM)
                    Next

                ' Writes clear daylight gaps between bars: each centreline distance is reduced by
                ' half of each neighbouring bar's thickness.
                Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                    ' The count passed is the last zero-based index, which matches the
                    ' arrBarThicknesses(intM - 1) reads for intM up to UBound.
                    arrBarThicknesses = PopulateBarThicknesses(oGlass, JoineryI, "Horizontal", UBound(sngGrilleBarHStartY) - 1, fltBarThickness, fltTotalBarThickness)

                    For intM = 1 To UBound(sngGrilleBarHStartY)

                        If InStr(strSpecifyDirection, "Bottom to Top") > 0 Then
                            intU = intM
                        Else
                            intU = UBound(sngGrilleBarHStartY) + 2 - intM
                        End If
                        If intM = 1 Then
                            ' For the Cross pattern the first horizontal value is copied from
                            ' "Grille Bar Spacing" rather than measured, and the closing gap below
                            ' is skipped.
                            If JoineryI.PatternType = PatternTypes.Cross Then
                                oGlass.Questions("Horizontal Specify " & intU).CurrentFloatValue = oGlass.Questions("Grille Bar Spacing").CurrentFloatValue
                            Else
                                ' First gap runs from the opening top to the near face of bar 1;
                                ' e.g. fltTop=0 and a bar of thickness 1 at 10 gives 9.5.
                                oGlass.Questions("Horizontal Specify " & intU).CurrentFloatValue = sngGrilleBarHStartY(intM) - fltTop - (arrBarThicknesses(intM - 1) / 2)
                            End If
                        Else
                            ' Between bars both half-thicknesses come off; bars of thickness 1 at
                            ' 10 and 25 give 25 - 10 - 1 = 14.
                            oGlass.Questions("Horizontal Specify " & intU).CurrentFloatValue = sngGrilleBarHStartY(intM) - sngYPrevious - ((arrBarThicknesses(intM - 2) / 2) + (arrBarThicknesses(intM - 1) / 2))
                        End If

                        ' The closing gap from the last bar's face to the opening end; with
                        ' fltHeight=40 and the last bar at 25 it is 14.5, so 9.5 + 14 + 14.5 plus
                        ' two bar thicknesses sums back to 40.
                        If intM = UBound(sngGrilleBarHStartY) AndAlso JoineryI.PatternType <> PatternTypes.Cross Then
                            If InStr(strSpecifyDirection, "Bottom to Top") > 0 Then
                                oGlass.Questions("Horizontal Specify " & intU + 1).CurrentFloatValue = fltTop + fltHeight - _
                                sngGrilleBarHStartY(intM) - (arrBarThicknesses(intM - 1) / 2)
                            Else
                                oGlass.Questions("Horizontal Specify " & intU - 1).CurrentFloatValue = fltTop + fltHeight - _
                                sngGrilleBarHStartY(intM) - (arrBarThicknesses(intM - 1) / 2)
                            End If
                        End If
                        sngYPrevious = sngGrilleBarHStartY(intM)
                    Next

                    ' Thicknesses are repopulated for the vertical bars before the vertical gaps
                    ' are computed, so the horizontal list is not reused.
                    arrBarThicknesses = PopulateBarThicknesses(oGlass, JoineryI, "Vertical", UBound(sngGrilleBarVStartX) - 1, fltBarThickness, fltTotalBarThickness)
                    For intM = 1 To UBound(sngGrilleBarVStartX)
                        intU = intM
                        If intM = 1 Then
                            oGlass.Questions("Vertical Specify " & intU).CurrentFloatValue = sngGrilleBarVStartX(intM) - fltLeft - arrBarThicknesses(intM - 1) / 2
                        Else
                            oGlass.Questions("Vertical Specify " & intU).CurrentFloatValue = sngGrilleBarVStartX(intM) - fltXPrevious - (arrBarThicknesses(intM - 2) / 2 + arrBarThicknesses(intM - 1) / 2)
                        End If
                        If intM = UBound(sngGrilleBarVStartX) Then
                            oGlass.Questions("Vertical Specify " & intU + 1).CurrentFloatValue = fltLeft + fltWidth - sngGrilleBarVStartX(intM) - (arrBarThicknesses(intM - 1) / 2)
                        End If
                        fltXPrevious = sngGrilleBarVStartX(intM)
                    Next
                ' Pairs bars from the outside in: the outermost pair's span goes to the highest
                ' number and the innermost pair's span to number 1; "Hub(s) Width" is centre to
                ' centre.
                Case "Hub(s) Width", "Outside to Outside"
                    Dim fltBarHalfWidth As Single = 0
                    ' This starting value is replaced inside each loop for "Outside to Outside" by
                    ' the two paired bars' half-thicknesses.
                    If strSpecifyType = "Outside to Outside" Then fltBarHalfWidth = fltBarThickness
                    Dim intFirstUBound As Integer
                    ' With no vertical bars this block is skipped and intFirstUBound keeps its
                    ' earlier value, which the horizontal block then sets for itself.
                    If UBound(sngGrilleBarVStartX) >= 1 Then
                        ' Picks half the bar count rounded down; e.g. 4 bars give 2 pairs, and 5
                        ' bars also give 2 pairs, leaving the middle bar out.
                        If UBound(sngGrilleBarVStartX) / 2 = CInt(UBound(sngGrilleBarVStartX) / 2) Then
                            intFirstUBound = CInt(UBound(sngGrilleBarVStartX) / 2)
                        Else
                            intFirstUBound = CInt((UBound(sngGrilleBarVStartX) - 1) / 2)
                        End If

                        arrBarThicknesses = PopulateBarThicknesses(oGlass, JoineryI, "Vertical", UBound(sngGrilleBarVStartX) - 1, fltBarThickness, fltTotalBarThickness)
                        For intM = 1 To intFirstUBound
                            If strSpecifyType = "Outside to Outside" Then
                                ' The mirror thickness index UBound(arrBarThicknesses) - (intM -
                                ' 1) pairs bar intM with its counterpart from the other end.
                                fltBarHalfWidth = arrBarThicknesses(intM - 1) / 2 + arrBarThicknesses(UBound(arrBarThicknesses) - (intM - 1)) / 2
                            End If
                            ' With vertical bars at 10, 20, 30 and 40: intM=1 writes Specify 2 =
                            ' 40 - 10 = 30 and intM=2 writes Specify 1 = 30 - 20 = 10.
                            oGlass.Questions("Vertical Specify " & intFirstUBound - (intM - 1)).CurrentFloatValue = sngGrilleBarVStartX(UBound(sngGrilleBarVStartX) - (intM - 1)) - sngGrilleBarVStartX(intM) + fltBarHalfWidth
                        Next
                    End If

                    ' Horizontal pairing follows the same rule, recomputing the pair count and
                    ' thicknesses for the horizontal bars.
                    If UBound(sngGrilleBarHStartY) >= 1 Then
                        If UBound(sngGrilleBarHStartY) / 2 = CInt(UBound(sngGrilleBarHStartY) / 2) Then
                            intFirstUBound = CInt(UBound(sngGrilleBarHStartY) / 2)
                        Else
                            intFirstUBound = CInt((UBound(sngGrilleBarHStartY) - 1) / 2)
                        End If
                        arrBarThicknesses = PopulateBarThicknesses(oGlass, JoineryI, "Horizontal", UBound(sngGrilleBarHStartY) - 1, fltBarThickness, fltTotalBarThickness)
                        For intM = 1 To intFirstUBound
                            If strSpecifyType = "Outside to Outside" Then
                                fltBarHalfWidth = arrBarThicknesses(intM - 1) / 2 + arrBarThicknesses(UBound(arrBarThicknesses) - (intM - 1)) / 2
                            End If
                            oGlass.Questions("Horizontal Specify " & intFirstUBound - (intM - 1)).CurrentFloatValue = sngGrilleBarHStartY(UBound(sngGrilleBarHStartY) - (intM - 1)) - sngGrilleBarHStartY(intM) + fltBarHalfWidth
                        Next
                    End If

            End Select

            ' A tolerance of zero or below becomes 1/32; this is written back to JoineryI, so
            ' later calls see the new value.
            If JoineryI.RoundBarLocationsTolerance <= 0 Then JoineryI.RoundBarLocationsTolerance = 1 / 32
            Dim fltTotalXVal As Single = 0
            ' One user-changed vertical value is enough to clear RoundBarXLocationsfromGlass on
            ' JoineryI, and the flag stays cleared after this call.
            If JoineryI.RoundBarXLocationsfromGlass Then
                intSpec = 1
                Do Until oGlass.Questions("Vertical Changed " & intSpec) Is Nothing
                    If oGlass.Questions("Vertical Changed " & intSpec).CurrentStringValue = "True" Then
                        JoineryI.RoundBarXLocationsfromGlass = False
                        Exit Do
                    End If
                    intSpec = intSpec + 1
                Loop
            End If

            ' Rounding and summing run only when the flag is clear; otherwise fltTotalXVal stays 0
            ' and the remainder step below does nothing.
            If Not JoineryI.RoundBarXLocationsfromGlass Then
                intSpec = 1
                Do Until oGlass.Questions("Vertical Specify " & intSpec) Is Nothing
                    If Not oGlass.Questions("Vertical Specify " & intSpec) Is Nothing AndAlso oGlass.Questions("Vertical Specify " & intSpec).Visible Then
                        ' CInt turns the tolerance into a choice: a value that converts to a whole
                        ' number 1 or above is a count of decimal places, while a fraction such as
                        ' 1/32 converts to 0 and selects RoundNearest.
                        If CInt(JoineryI.RoundBarLocationsTolerance) > 0 Then
                            Dim strTemp As String
                            ' Values whose text has no decimal point are left unchanged in this
                            ' branch but are still summed.
                            If InStr(oGlass.Questions("Vertical Specify " & intSpec).CurrentFloatValue, ".") > 0 Then
                                strTemp = CStr(CDbl(oGlass.Questions("Vertical Specify " & intSpec).CurrentFloatValue))
                                ' Rounds to one extra place and then cuts the text after the
                                ' wanted places; e.g. 3.14159 with 2 places becomes 3.142 and then
                                ' "3.14".
                                strTemp = Math.Round(CType(strTemp, Single), CInt(JoineryI.RoundBarLocationsTolerance) + 1)
                                If InStr(strTemp, ".") > 0 Then
                                    oGlass.Questions("Vertical Specify " & intSpec).CurrentFloatValue = CType(Mid(strTemp, 1, InStr(strTemp, ".") + CInt(JoineryI.RoundBarLocationsTolerance)), Single)
                                Else
                                    oGlass.Questions("Vertical Specify " & intSpec).CurrentFloatValue = CType(strTemp, Single)
                                End If
                            End If
                            fltTotalXVal += oGlass.Questions("Vertical Specify " & intSpec).CurrentFloatValue
                        Else
                            ' RoundAllValues rounds every visible value to the nearest tolerance
                            ' step, while OnlyRoundUnchangedValues skips entries whose "Vertical
                            ' Changed" question is "True" but still adds them to the total.
                            If JoineryI.CustomSpecifyRounding = RoundEnum.RoundAllValues Then
                                oGlass.Questions("Vertical Specify " & intSpec).CurrentFloatValue = RoundNearest(oGlass.Questions("Vertical Specify " & intSpec).CurrentFloatValue, JoineryI.RoundBarLocationsTolerance)
                                fltTotalXVal += oGlass.Questions("Vertical Specify " & intSpec).CurrentFloatValue
                            ElseIf JoineryI.CustomSpecifyRounding = RoundEnum.OnlyRoundUnchangedValues Then
                                If UCase(oGlass.Questions("Vertical Changed " & intSpec).CurrentStringValue) = UCase("False") Then
                                    oGlass.Questions("Vertical Specify " & intSpec).CurrentFloatValue = RoundNearest(oGlass.Questions("Vertical Specify " & intSpec).CurrentFloatValue, JoineryI.RoundBarLocationsTolerance)
                                End If
                                fltTotalXVal += oGlass.Questions("Vertical Specify " & intSpec).CurrentFloatValue
                            End If
                        End If
                    End If
                    intSpec = intSpec + 1
                Loop
            End If

            ' The remainder is redistributed only for fractional tolerances and only in the two
            ' continuous modes, where the values are meant to add up to the full width or height.
            If CInt(JoineryI.RoundBarLocationsTolerance) = 0 Then


                Select Case strSpecifyType
                    Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                        If fltTotalXVal > 0 Then
                            Select Case strSpecifyType
                                Case "CL Coordinates from OS Glass (Continuous)"
                                    ' Turns the sum of rounded gaps into the leftover needed to
                                    ' reach the reference width; e.g. width 40 and a sum of
                                    ' 39.9375 leave 0.0625.
                                    fltTotalXVal = oGlass.Width - fltTotalXVal
                                Case "CL Coordinates from OS Unit (Continuous)"
                                    fltTotalXVal = window.Width - fltTotalXVal
                            End Select
                            Dim intOriginalNumberWide As Integer
                            ' Converts "Number Wide" into a count of spaces: n bars make n+1
                            ' spaces when the reference counts bars, otherwise the value is taken
                            ' as the space count.
                            If JoineryI.WideHighReference = WideHighReference.Number_Of_Bars Then
                                intOriginalNumberWide = oGlass.Questions("Number Wide").CurrentFloatValue + 1
                            Else
                                intOriginalNumberWide = oGlass.Questions("Number Wide").CurrentFloatValue
                            End If
                            ' When both end spaces were set by the user, and RoundAllValues is not
                            ' selected, the leftover is shared equally among the spaces the user
                            ' did not change.
                            If oGlass.Questions("Vertical Changed " & 1).CurrentStringValue = "True" And _
                            oGlass.Questions("Vertical Changed " & intOriginalNumberWide).CurrentStringValue = "True" And _
                            Not JoineryI.CustomSpecifyRounding = RoundEnum.RoundAllValues Then
                                Dim intNumberUnChanged As Integer = 0
                                For intM = 1 To intOriginalNumberWide
                                    If oGlass.Questions("Vertical Changed " & intM).CurrentStringValue <> "True" Then
                                        intNumberUnChanged += 1
                                    End If
                                Next
                                If intNumberUnChanged > 0 Then
                                    ' E.g. a leftover of 0.0625 over 2 unchanged spaces adds
                                    ' 0.03125 to each; with none unchanged nothing is added.
                                    fltTotalXVal = fltTotalXVal / intNumberUnChanged
                                    For intM = 1 To intOriginalNumberWide
                                        If oGlass.Questions("Vertical Changed " & intM).CurrentStringValue <> "True" Then
                                            oGlass.Questions("Vertical Specify " & intM).CurrentFloatValue += fltTotalXVal
                                        End If
                                    Next
                                End If
                            Else
                                ' When exactly one end was changed by the user, the whole leftover
                                ' goes to the other end.
                                If (oGlass.Questions("Vertical Changed " & 1).CurrentStringValue = "True" Or _
                                oGlass.Questions("Vertical Changed " & intOriginalNumberWide).CurrentStringValue = "True") And _
                                Not JoineryI.CustomSpecifyRounding = RoundEnum.RoundAllValues Then
                                    If oGlass.Questions("Vertical Changed " & 1).CurrentStringValue = "True" Then
                                        oGlass.Questions("Vertical Specify " & intOriginalNumberWide).CurrentFloatValue += fltTotalXVal
                                    Else
                                        oGlass.Questions("Vertical Specify 1").CurrentFloatValue += fltTotalXVal
                                    End If
                                Else
                                    ' Otherwise the leftover is split between the first and last
                                    ' spaces; 0.0625 adds 0.03125 to each.
                                    oGlass.Questions("Vertical Specify 1").CurrentFloatValue += fltTotalXVal / 2
                                    oGlass.Questions("Vertical Specify " & intOriginalNumberWide).CurrentFloatValue += fltTotalXVal / 2
                                End If
                            End If
                        End If
                End Select
            End If

            Dim fltTotalYVal As Single
            fltTotalYVal = 0
            ' Mirrors the vertical check: one user-changed horizontal value clears
            ' RoundBarYLocationsfromGlass on JoineryI for later calls too.
            If JoineryI.RoundBarYLocationsfromGlass Then
                intSpec = 1
                Do Until oGlass.Questions("Horizontal Changed " & intSpec) Is Nothing
                    If oGlass.Questions("Horizontal Changed " & intSpec).CurrentStringValue = "True" Then
                        JoineryI.RoundBarYLocationsfromGlass = False
                        Exit Do
                    End If
                    intSpec = intSpec + 1
                Loop
            End If

            If Not JoineryI.RoundBarYLocationsfromGlass Then ' if not specify from glass
                intSpec = 1
                Do Until oGlass.Questions("Horizontal Specify " & intSpec) Is Nothing
                    ' Unlike the vertical loop, which skips hidden entries and carries on, this
                    ' loop stops at the first hidden horizontal value.
                    If oGlass.Questions("Horizontal Specify " & intSpec) Is Nothing OrElse _
                    Not oGlass.Questions("Horizontal Specify " & intSpec).Visible Then Exit Do 'no need to do further!
                    If CInt(JoineryI.RoundBarLocationsTolerance) > 0 Then
                        Dim strTemp As String
                        ' Same truncation as the vertical branch: round to one extra decimal
                        ' place, then cut the text to the tolerance's place count.
                        If InStr(oGlass.Questions("Horizontal Specify " & intSpec).CurrentFloatValue, ".") > 0 Then
                            strTemp = CStr(CDbl(oGlass.Questions("Horizontal Specify " & intSpec).CurrentFloatValue))
                            strTemp = Math.Round(CType(strTemp, Single), CInt(JoineryI.RoundBarLocationsTolerance) + 1)
                            If InStr(strTemp, ".") > 0 Then
                                oGlass.Questions("Horizontal Specify " & intSpec).CurrentFloatValue = CType(Mid(strTemp, 1, InStr(strTemp, ".") + CInt(JoineryI.RoundBarLocationsTolerance)), Single)
                            Else
                                oGlass.Questions("Horizontal Specify " & intSpec).CurrentFloatValue = CType(strTemp, Single)
                            End If
                        End If

                        fltTotalYVal += oGlass.Questions("Horizontal Specify " & intSpec).CurrentFloatValue
                    Else
                        ' Same rounding choice as for verticals, driven by the "Horizontal
                        ' Changed" flags.
                        If JoineryI.CustomSpecifyRounding = RoundEnum.RoundAllValues Then
                            oGlass.Questions("Horizontal Specify " & intSpec).CurrentFloatValue = RoundNearest(oGlass.Questions("Horizontal Specify " & intSpec).CurrentFloatValue, JoineryI.RoundBarLocationsTolerance)
                            fltTotalYVal += oGlass.Questions("Horizontal Specify " & intSpec).CurrentFloatValue
                        ElseIf JoineryI.CustomSpecifyRounding = RoundEnum.OnlyRoundUnchangedValues Then
                            If UCase(oGlass.Questions("Horizontal Changed " & intSpec).CurrentStringValue) = UCase("False") Then
                                oGlass.Questions("Horizontal Specify " & intSpec).CurrentFloatValue = RoundNearest(oGlass.Questions("Horizontal Specify " & intSpec).CurrentFloatValue, JoineryI.RoundBarLocationsTolerance)
                            End If
                            fltTotalYVal += oGlass.Questions("Horizontal Specify " & intSpec).CurrentFloatValue
                        End If
                    End If
                    intSpec = intSpec + 1
                Loop
            End If

            ' Horizontal leftover redistribution follows the vertical rules, measured against the
            ' glass or unit height.
            If CInt(JoineryI.RoundBarLocationsTolerance) = 0 Then


                Select Case strSpecifyType
                    Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                        If fltTotalYVal > 0 Then
                            Select Case strSpecifyType
                                Case "CL Coordinates from OS Glass (Continuous)"
                                    ' E.g. height 40 with rounded gaps summing to 40.03125 gives
                                    ' -0.03125, which is still spread over the end spaces.
                                    fltTotalYVal = oGlass.Height - fltTotalYVal
                                Case "CL Coordinates from OS Unit (Continuous)"
                                    fltTotalYVal = window.Height - fltTotalYVal
                            End Select

                            Dim intOriginalNumberHigh As Integer
                            ' "Number High" becomes a space count in the same way as "Number
                            ' Wide".
                            If JoineryI.WideHighReference = WideHighReference.Number_Of_Bars Then
                                intOriginalNumberHigh = oGlass.Questions("Number High").CurrentFloatValue + 1
                            Else
                                intOriginalNumberHigh = oGlass.Questions("Number High").CurrentFloatValue
                            End If

                            ' Both ends user-set and RoundAllValues not selected: the leftover is
                            ' divided among the unchanged spaces.
                            If oGlass.Questions("Horizontal Changed " & 1).CurrentStringValue = "True" And _
                            oGlass.Questions("Horizontal Changed " & intOriginalNumberHigh).CurrentStringValue = "True" And _
                            Not JoineryI.CustomSpecifyRounding = RoundEnum.RoundAllValues Then

                                Dim intNumberUnChanged As Integer = 0
                                For intM = 1 To intOriginalNumberHigh
                                    If oGlass.Questions("Horizontal Changed " & intM).CurrentStringValue <> "True" Then
                                        intNumberUnChanged += 1
                                    End If
                                Next
                                If intNumberUnChanged > 0 Then
                                    fltTotalYVal = fltTotalYVal / intNumberUnChanged
                                    For intM = 1 To intOriginalNumberHigh
                                        If oGlass.Questions("Horizontal Changed " & intM).CurrentStringValue <> "True" Then
                                            oGlass.Questions("Horizontal Specify " & intM).CurrentFloatValue += fltTotalYVal
                                        End If
                                    Next
                                End If
                            Else
                                ' One end user-set: the leftover goes entirely to the opposite
                                ' end; with neither set, it is halved between the two ends.
                                If (oGlass.Questions("Horizontal Changed " & 1).CurrentStringValue = "True" Or _
                                    oGlass.Questions("Horizontal Changed " & intOriginalNumberHigh).CurrentStringValue = "True") And _
                                    Not JoineryI.CustomSpecifyRounding = RoundEnum.RoundAllValues Then
                                    If oGlass.Questions("Horizontal Changed " & 1).CurrentStringValue = "True" Then
                                        oGlass.Questions("Horizontal Specify " & intOriginalNumberHigh).CurrentFloatValue += fltTotalYVal
                                    Else
                                        oGlass.Questions("Horizontal Specify 1").CurrentFloatValue += fltTotalYVal
                                    End If
                                Else
                                    oGlass.Questions("Horizontal Specify 1").CurrentFloatValue += fltTotalYVal / 2
                                    oGlass.Questions("Horizontal Specify " & intOriginalNumberHigh).CurrentFloatValue += fltTotalYVal / 2
                                End If
                            End If
                        End If
                End Select
            End If

        End If

        If blnContinueHSpec Then 'this logic enables us to tell if the specification list changed so that all glasses can be updated.
            ' Snapshot index intSpec pairs with question number intSpec + 1, and only as many
            ' entries as were captured as positive are compared.
            For intSpec = 0 To arrHSpecify.Count - 1
                oQNew = oGlass.Questions("Horizontal Specify " & intSpec + 1)
                If Not oQNew Is Nothing Then
                    ' A difference of at least 1/2^7 = 0.0078125 counts as a change, so rounding
                    ' drift below that leaves the flag alone.
                    If System.Math.Abs(oQNew.CurrentFloatValue - arrHSpecify(intSpec)) >= (1 / 2 ^ 7) Then
                        oQNew = oGlass.Questions("Horizontal Changed " & intSpec + 1)
                        If Not oQNew Is Nothing Then
                            ' Flags are only set to "True" here, never cleared, and they drive the
                            ' user-changed handling in the rounding and redistribution steps of
                            ' later calls.
                            oQNew.CurrentStringValue = "True"
                        End If
                    End If
                End If
            Next
        End If
        If blnContinueVSpec Then
            ' Vertical change detection uses the same pairing and the same 0.0078125 threshold as
            ' the horizontal pass.
            For intSpec = 0 To arrVSpecify.Count - 1
                oQNew = oGlass.Questions("Vertical Specify " & intSpec + 1)
                If Not oQNew Is Nothing Then
                    If System.Math.Abs(oQNew.CurrentFloatValue - arrVSpecify(intSpec)) >= (1 / 2 ^ 7) Then
                        oQNew = oGlass.Questions("Vertical Changed " & intSpec + 1)
                        If Not oQNew Is Nothing Then
                            oQNew.CurrentStringValue = "True"
                        End If
                    End If
                End If
            Next
        End If
    End Sub

End Class
