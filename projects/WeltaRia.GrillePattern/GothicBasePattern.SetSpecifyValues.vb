' Computes the 'Vertical Specify N' and 'Horizontal Specify N' question values of a glass for a
' Gothic grille pattern from the bars already drawn on it. The method first gathers the
' free-standing bars whose centres lie inside the glass daylight opening. It merges bars that sit
' within one bar thickness of each other and reduces them to two sorted coordinate lists, with
' diagonal bars contributing an X position. Those lists become offsets, gaps or spans according to
' the 'Custom Specify Type' and direction answers, and are then rounded to the joinery's round-bar
' tolerance. For the continuous types, any rounding remainder is pushed back into the end or
' unchanged values. The joinery's division start point and offsets are switched to the true
' daylight opening for the whole calculation and put back at the end.
Imports System.Math
Imports System.Windows.Forms
Imports WeltaRia.GrillePattern.GrilleCalculate.GetGrilleBarRoutines

Public MustInherit Partial Class GothicBasePattern
    Inherits PatternLibrary

#Region "Routine for Querry with Questions when Specify Type is 'Custom Specify'"
    ''' <summary>
    ''' Results are written through SetCurrentFloatValueAndAnsweredBy with AnsweredBy.Rule, except
    ''' the bottom-rectangle and remainder adjustments, which add to CurrentFloatValue directly.
    ''' Some question lookups are tested against Nothing. Others, such as 'Lower Rectangle Specify
    ''' Type', 'Number Wide' and the numbered 'Vertical Changed' questions, are read without a test
    ''' and are expected to exist.
    ''' </summary>
    Public Overrides Sub SetSpecifyValues(ByVal SourceGlass As WeltaRia.Glass)
        '///Description
        '///This method will be used to set the Vertical and Horizontal Specify Questions using the values from GrilleBars that are not attached
        '///to any other GrilleBar for a Gothic pattern. This means that figures different than a Rectangle have to be Specified individually with 'Custom Specify',
        '///this including the ellipse-type shape (for which a rectangle is used). 
        '///Only the part circumscribed by Daylight Opening (DO) is considered. This routine will not affect attached GrilleBars.
        '///The DO is used as the basis for 'CL Coordinates from OS Unit','CL Coordinates from OS Glass (Baseline)', 
        '///'Hub(s) Width', 'Outside to Outside','Daylight Opening' types of specification; the 'Custom Specifies' will be shifted right and/or left
        '/// if they don't accomplish this criteria.

        Dim intcount As Integer
        Dim intZigZagBars As Integer
        Dim blnDupe As Boolean
        ' Set to the bar thickness below; it serves both as the matching tolerance when merging
        ' bars and as the bar width subtracted from daylight-opening gaps.
        Dim sngIncompleteBarWidth As Single

        Dim sngDOStartX As Single
        Dim sngDOWidth As Single
        Dim sngDOStartY As Single
        Dim sngDOHeight As Single
        Dim sngBarEndY As Single

        ' Sum of the rounded specify values in one direction; used for the vertical pass, then
        ' reset and reused for the horizontal pass.
        Dim total As Single
        Dim j As Integer
        Dim str As String

        'Get the shaping of the window so we know which points to consider
        Dim wid As WeltaRia.WindowTypes
        Dim fac As WeltaRia.FacingTypes

        GetGlassShape(SourceGlass, wid, fac)
        Dim custback As Boolean
        Dim JoineryCustSpec As JoineryInfoGothic
        JoineryCustSpec = Nothing
        ' The joinery object is changed in place below, so its original division start point and
        ' four offsets are copied first and restored at the end when custback is set.
        JoineryCustSpec = Me.GetJoineryTypeForPatternGothic(SourceGlass)

        '----- Set the division start point to DO ----------------------------------------------------
        Dim dsp As BasePatternLibrary.DivisionStartPointEnum = JoineryCustSpec.DivisionStartPoint
        Dim Head_LS_off As Single = JoineryCustSpec.LightSpeed_HeadOffset
        Dim left_LS_off As Single = JoineryCustSpec.LightSpeed_LeftOffset
        Dim sill_LS_off As Single = JoineryCustSpec.LightSpeed_SillOffset
        Dim right_LS_off As Single = JoineryCustSpec.LightSpeed_RightOffset
        custback = False
        ' When this holds, GetDOWidth, GetDOHeight and GetLineGrilleBar below all receive a
        ' joinery with DO as start point and zero offsets; custback records that the saved values
        ' must be written back.
        If Me.ShouldCustomSpecifyDLOTypesUseTrueDLO(SourceGlass, JoineryCustSpec) Then
            JoineryCustSpec.DivisionStartPoint = BasePatternLibrary.DivisionStartPointEnum.DO
            JoineryCustSpec.LightSpeed_HeadOffset = 0
            JoineryCustSpec.LightSpeed_LeftOffset = 0
            JoineryCustSpec.LightSpeed_SillOffset = 0
            JoineryCustSpec.LightSpeed_RightOffset = 0
            custback = True
        End If
        '---------------------------------------------------------------------------------------------------

        sngIncompleteBarWidth = Me.Grilleapp.BarThickness
        ' Holds the kept, merged bars, plus at most one extra bar found for the lower rectangle.
        Dim arrGrilleBars As New GrilleBarList
        Dim objGrilleBar, objCompareGrilleBar As GrilleBar
        Dim CenterX, CenterY As Single
        Dim blnIsInGrille As Boolean

        Dim qstn As Question
        Dim bottomrectangle As Boolean
        bottomrectangle = False
        qstn = Nothing
        ' 'Phantom' anywhere in the visible answer marks a lower rectangle. A missing or hidden
        ' question leaves bottomrectangle False, which disables both the extra bar search and the
        ' half-bar widening of horizontal gaps.
        qstn = SourceGlass.Questions("Lower Rectangle Pattern")
        If Not (IsNothing(qstn)) Then
            If qstn.Visible AndAlso InStr(qstn.CurrentStringValue, "Phantom") > 0 Then
                bottomrectangle = True
            End If
        End If


        ' All of the specify work is skipped when this question is missing; only the joinery
        ' restore at the end still runs.
        If SourceGlass.Questions("Custom Specify Type") IsNot Nothing Then
            Dim strCustomSpecType As String = SourceGlass.Questions("Custom Specify Type").CurrentStringValue
            Dim strCustomSpecDirection As String
            If SourceGlass.Questions("Custom Specify Direction") IsNot Nothing Then
                strCustomSpecDirection = SourceGlass.Questions("Custom Specify Direction").CurrentStringValue
            Else
                ' Without a direction question, the direction defaults to bottom to top, except
                ' for the top-to-bottom daylight opening type. Only the 'Bottom to Top' substring
                ' of the direction matters to the horizontal cases.
                strCustomSpecDirection = "Left to Right, Bottom to Top" 'Default Case
                If strCustomSpecType = "Daylight Opening (Left to Right, Top to Bottom)" Then
                    strCustomSpecDirection = "Left to Right, Top to Bottom"
                End If
            End If

            'First check for bars outside of DO
            For Each objGrilleBar In GrilleBars
                ' Bar midpoint: a bar from (2,4) to (8,4) has its centre at (5,4). Only the centre
                ' decides whether the bar is in the opening, so a bar that crosses the opening
                ' edge still counts if its centre is inside.
                CenterX = objGrilleBar.DrawStartX + (objGrilleBar.DrawEndX - objGrilleBar.DrawStartX) / 2
                CenterY = objGrilleBar.DrawStartY + (objGrilleBar.DrawEndY - objGrilleBar.DrawStartY) / 2
                ' The test is strict and uses the glass DO fields, not the joinery-based opening
                ' read later, so a bar centred exactly on the opening edge is ignored.
                If CenterX > SourceGlass.DOStartX And CenterX < (SourceGlass.DOStartX + SourceGlass.DOWidth) And CenterY > SourceGlass.DOStartY And CenterY < (SourceGlass.DOStartY + SourceGlass.DOHeight) Then
                    blnIsInGrille = False
                    ' A bar is dropped when a bar of the same type is already kept within one bar
                    ' thickness of it, so the first such bar in GrilleBars wins. Example with
                    ' thickness 0.75: a kept horizontal at Y 10 absorbs a new one at Y 10.5, since
                    ' 10.5+0.75 > 10 and 10.5-0.75 < 10.
                    For Each objCompareGrilleBar In arrGrilleBars
                        If objCompareGrilleBar.GrilleBarType = objGrilleBar.GrilleBarType Then

                            If objGrilleBar.GrilleBarType = GrilleBarTypes.Horizontal Then
                                If objGrilleBar.DrawStartY + sngIncompleteBarWidth > objCompareGrilleBar.DrawStartY And objGrilleBar.DrawStartY - sngIncompleteBarWidth < objCompareGrilleBar.DrawStartY Then
                                    blnIsInGrille = True
                                    Exit For
                                End If
                            ElseIf objGrilleBar.GrilleBarType = GrilleBarTypes.Vert Then
                                If objGrilleBar.DrawStartX + sngIncompleteBarWidth > objCompareGrilleBar.DrawStartX And objGrilleBar.DrawStartX - sngIncompleteBarWidth < objCompareGrilleBar.DrawStartX Then
                                    blnIsInGrille = True
                                    Exit For
                                End If
                            Else
                                ' For diagonal and other types, the new bar's start X is compared
                                ' with the kept bar's end X rather than start with start.
                                If objGrilleBar.DrawStartX + sngIncompleteBarWidth > objCompareGrilleBar.DrawEndX And objGrilleBar.DrawStartX - sngIncompleteBarWidth < objCompareGrilleBar.DrawEndX Then
                                    blnIsInGrille = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next

                    If blnIsInGrille = False Then
                        arrGrilleBars.Add(objGrilleBar)
                    End If
                End If
            Next
            'Now get all bars that belong to "Bottom Continuous" rectangle in Gothic patterns
            If bottomrectangle Then
                ' Only vertical bars are considered, and the loop stops at the first one for which
                ' GetLineGrilleBar returns a bar with segments, so at most one bar is appended.
                ' The Exit For right after Add also keeps the For Each from moving on through the
                ' list it just changed.
                For Each objGrilleBar In arrGrilleBars
                    Select Case objGrilleBar.GrilleBarType
                        Case GrilleBarTypes.Vert
                            ' The end that does not touch another bar supplies the Y position. If
                            ' both ends touch, sngBarEndY keeps its previous value, which is 0
                            ' before any assignment.
                            If objGrilleBar.EndTouch = False Then
                                sngBarEndY = objGrilleBar.DrawEndY
                            ElseIf objGrilleBar.StartTouch = False Then
                                sngBarEndY = objGrilleBar.DrawStartY
                            End If
                            ' The returned bar becomes an ordinary entry of arrGrilleBars, so the
                            ' coordinate pass below files it by its own bar type.
                            Dim fouteLineBar As GrilleBar = GetGrilleBarRoutines.GetLineGrilleBar(objGrilleBar.DrawStartX, sngBarEndY, 0, Grilleapp.BarThickness, SourceGlass, Nothing, Nothing, JoineryCustSpec)
                            If Not IsNothing(fouteLineBar) Then
                                If fouteLineBar.GrilleBarSegments.Count > 0 Then
                                    arrGrilleBars.Add(fouteLineBar)
                                    Exit For 'only the first found 
                                End If
                            End If
                    End Select
                Next
            End If

            ' Both arrays start with a placeholder 0 at index 0 and the counters at 1, so real
            ' coordinates fill indexes 1 to UBound. After sorting, the loops read from index 1 on,
            ' relying on the placeholder still sorting first, which holds while coordinates are
            ' not negative.
            Dim arrHorizontalLines(0) As Single
            Dim arrVerticalLines(0) As Single
            Dim intHorizontalLineCounter As Integer = 1
            Dim intVerticalLineCounter As Integer = 1
            For Each objGrilleBar In arrGrilleBars
                If objGrilleBar.GrilleBarType = GrilleBarTypes.Horizontal Then
                    ' Horizontal and vertical positions are stored without further merging because
                    ' the earlier pass already merged them within a bar thickness.
                    ReDim Preserve arrHorizontalLines(intHorizontalLineCounter)
                    arrHorizontalLines(intHorizontalLineCounter) = objGrilleBar.DrawStartY
                    intHorizontalLineCounter += 1
                ElseIf objGrilleBar.GrilleBarType = GrilleBarTypes.Vert Then
                    ReDim Preserve arrVerticalLines(intVerticalLineCounter)
                    arrVerticalLines(intVerticalLineCounter) = objGrilleBar.DrawStartX
                    intVerticalLineCounter += 1
                Else
                    ' A diagonal bar is reduced to one vertical line position, the X of its
                    ' lower-Y end: the start when the end is higher, otherwise the end.
                    If objGrilleBar.DrawEndY > objGrilleBar.DrawStartY Then
                        CenterX = objGrilleBar.DrawStartX
                    Else
                        CenterX = objGrilleBar.DrawEndX
                    End If

                    'Check if a bar is mimicking another. Usually the case with an Ellipse with Joinery
                    For Each objCompareGrilleBar In arrGrilleBars
                        If objCompareGrilleBar.GrilleBarType = GrilleBarTypes.DiagonalUpRightToLeft And objGrilleBar IsNot objCompareGrilleBar Then
                            If objCompareGrilleBar.DrawEndY > objCompareGrilleBar.DrawStartY Then
                                CenterY = objCompareGrilleBar.DrawStartX
                            Else
                                CenterY = objCompareGrilleBar.DrawEndX
                            End If
                            If Math.Abs(CenterY - CenterX) < Me.Grilleapp.BarThickness / 2 Then
                                CenterX = CenterX - ((CenterX - CenterY) / 2)
                                Exit For
                            End If
                        End If
                    Next

                    ' The check is inclusive and runs from index 0, so a diagonal position within
                    ' half a bar thickness of any stored vertical line, or of the 0 placeholder,
                    ' is not added again.
                    blnDupe = False
                    For intcount = 0 To UBound(arrVerticalLines)
                        If Abs(arrVerticalLines(intcount) - CenterX) <= Me.Grilleapp.BarThickness / 2 Then
                            blnDupe = True
                        End If
                    Next
                    If blnDupe = False Then
                        ReDim Preserve arrVerticalLines(intVerticalLineCounter)
                        arrVerticalLines(intVerticalLineCounter) = CenterX
                        intVerticalLineCounter += 1
                    End If

                End If
            Next

            ' Sorting ascending makes index 1 the lowest coordinate, so Specify numbering follows
            ' increasing X, and increasing Y unless the direction reverses it.
            Array.Sort(arrHorizontalLines)
            Array.Sort(arrVerticalLines)


            ' These fill the opening start and size through their output arguments, using the
            ' joinery as possibly switched to DO above; only the Daylight Opening cases read them.
            Me.GetDOWidth(SourceGlass, Me.window, sngDOStartX, sngDOWidth, JoineryCustSpec)
            Me.GetDOHeight(SourceGlass, Me.window, sngDOStartY, sngDOHeight, JoineryCustSpec)

            Dim CUline As Integer
            'First time for Custom Specify (only for Vertical direction)  
            Select Case strCustomSpecType
                Case "CL Coordinates from OS Unit"
                    For CUline = 1 To UBound(arrVerticalLines)
                        ' Each value is the centreline X measured from the unit's start; the
                        ' Baseline case below measures from the glass start instead.
                        SourceGlass.Questions("Vertical Specify " & CUline).SetCurrentFloatValueAndAnsweredBy(arrVerticalLines(CUline) - Me.window.StartX, AnsweredBy.Rule)
                    Next

                Case "CL Coordinates from OS Glass (Baseline)"
                    For CUline = 1 To UBound(arrVerticalLines)
                        SourceGlass.Questions("Vertical Specify " & CUline).SetCurrentFloatValueAndAnsweredBy(arrVerticalLines(CUline) - SourceGlass.StartX, AnsweredBy.Rule)
                    Next

                Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                    Dim BasePointX, BasePointY, LastPointX, BaseHeight, BaseWidth As Single

                    ' Both continuous types share one loop; only the base point and width differ,
                    ' taken from the glass for the first and from the unit for the second.
                    Select Case strCustomSpecType
                        Case "CL Coordinates from OS Glass (Continuous)"
                            BasePointX = SourceGlass.StartX
                            BasePointY = SourceGlass.StartY
                            BaseWidth = SourceGlass.Width
                            BaseHeight = SourceGlass.Height
                        Case "CL Coordinates from OS Unit (Continuous)"
                            BasePointX = Me.window.StartX
                            BasePointY = Me.window.StartY
                            BaseWidth = Me.window.Width
                            BaseHeight = Me.window.Height
                    End Select

                    ' Values are successive distances: the first line to the base, each line to
                    ' the previous one, and finally the far edge to the last line. Example with
                    ' base 0, width 30 and lines at 10 and 20: Specify 1 = 10, Specify 2 = 10,
                    ' Specify 3 = 10.
                    For CUline = 1 To UBound(arrVerticalLines)

                        Dim Rowcounter As Int32 = CUline
                        If CUline = 1 Then
                            SourceGlass.Questions("Vertical Specify " & Rowcounter).SetCurrentFloatValueAndAnsweredBy(arrVerticalLines(CUline) - BasePointX, AnsweredBy.Rule)
                        Else
                            SourceGlass.Questions("Vertical Specify " & Rowcounter).SetCurrentFloatValueAndAnsweredBy(arrVerticalLines(CUline) - LastPointX, AnsweredBy.Rule)
                        End If
                        If CUline = UBound(arrVerticalLines) Then
                            'this condition added so that the 'vertical specify ' will have a value at the last array if it isnt 0 
                            SourceGlass.Questions("Vertical Specify " & Rowcounter + 1).SetCurrentFloatValueAndAnsweredBy(BasePointX + BaseWidth - arrVerticalLines(CUline), AnsweredBy.Rule)
                        End If
                        LastPointX = arrVerticalLines(CUline)
                    Next

                Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                    Dim LastPointX As Single
                    ' Gaps are measured between bar edges, so half a bar is taken off at each
                    ' opening edge and a full bar between lines. Example: opening start 0, width
                    ' 30, thickness 1, lines at 10 and 20 give 9.5, 9 and 9.5, which sum to 30
                    ' minus two bar widths.
                    For CUline = 1 To UBound(arrVerticalLines)
                        Dim Rowcounter As Int32 = CUline
                        If CUline = 1 Then
                            SourceGlass.Questions("Vertical Specify " & Rowcounter).SetCurrentFloatValueAndAnsweredBy(arrVerticalLines(CUline) - sngDOStartX - sngIncompleteBarWidth / 2, AnsweredBy.Rule)
                        Else
                            SourceGlass.Questions("Vertical Specify " & Rowcounter).SetCurrentFloatValueAndAnsweredBy(arrVerticalLines(CUline) - LastPointX - sngIncompleteBarWidth, AnsweredBy.Rule)
                        End If

                        If CUline = UBound(arrVerticalLines) Then
                            'this condition added so that the 'vertical specify ' will have a value at the last array if it isnt 0 
                            SourceGlass.Questions("Vertical Specify " & Rowcounter + 1).SetCurrentFloatValueAndAnsweredBy(sngDOStartX + sngDOWidth - arrVerticalLines(CUline) - (sngIncompleteBarWidth / 2), AnsweredBy.Rule)
                        End If
                        LastPointX = arrVerticalLines(CUline)
                    Next

                Case "Hub(s) Width", "Outside to Outside"
                    Dim BarThickness As Single  'if outside to ouside is chosen
                    Dim middlePonit As Integer
                    BarThickness = 0
                    If strCustomSpecType = "Outside to Outside" Then
                        BarThickness = sngIncompleteBarWidth
                    End If
                    If UBound(arrVerticalLines) >= 1 Then
                        ' Parity test: the division equals its integer conversion only when the
                        ' line count is even.
                        If UBound(arrVerticalLines) / 2 = CInt(UBound(arrVerticalLines) / 2) Then
                            middlePonit = UBound(arrVerticalLines) / 2
                        Else
                            middlePonit = (UBound(arrVerticalLines) - 1) / 2
                        End If
                        For CUline = 1 To middlePonit
                            SourceGlass.Questions("Vertical Specify " & middlePonit - (CUline - 1)).SetCurrentFloatValueAndAnsweredBy(arrVerticalLines(UBound(arrVerticalLines) - (CUline - 1)) - arrVerticalLines(CUline) + BarThickness, AnsweredBy.Rule)
                        Next
                    End If

            End Select

            'vert case has been completed so have to transfer the specify to lower rectangle
            strCustomSpecType = SourceGlass.Questions("Custom Specify Type").CurrentStringValue
            ' The type is re-read. For the two hub types, whose spans were already covered by the
            ' vertical pass, the horizontal pass uses the 'Lower Rectangle Specify Type' answer
            ' instead, which is expected to exist.
            If strCustomSpecType = "Hub(s) Width" Or strCustomSpecType = "Outside to Outside" Then
                strCustomSpecType = SourceGlass.Questions("Lower Rectangle Specify Type").CurrentStringValue
            End If

            Select Case strCustomSpecType
                Case "CL Coordinates from OS Unit"
                    For CUline = 1 To UBound(arrHorizontalLines)
                        ' With 'Bottom to Top', values are distances above the unit start,
                        ' numbered upward. Otherwise they are distances below the unit's far edge
                        ' with reversed numbering, so with three lines the lowest goes to Specify
                        ' 3.
                        If InStr(strCustomSpecDirection, "Bottom to Top") > 0 Then
                            SourceGlass.Questions("Horizontal Specify " & CUline).SetCurrentFloatValueAndAnsweredBy(arrHorizontalLines(CUline) - Me.window.StartY, AnsweredBy.Rule)
                        Else
                            intZigZagBars = UBound(arrHorizontalLines) + 1 - CUline
                            SourceGlass.Questions("Horizontal Specify " & intZigZagBars).SetCurrentFloatValueAndAnsweredBy((Me.window.StartY + Me.window.Height) - arrHorizontalLines(CUline), AnsweredBy.Rule)
                        End If
                    Next

                Case "CL Coordinates from OS Glass (Baseline)"
                    For CUline = 1 To UBound(arrHorizontalLines)
                        If InStr(strCustomSpecDirection, "Bottom to Top") > 0 Then
                            SourceGlass.Questions("Horizontal Specify " & CUline).SetCurrentFloatValueAndAnsweredBy(arrHorizontalLines(CUline) - SourceGlass.StartY, AnsweredBy.Rule)
                        Else
                            intZigZagBars = UBound(arrHorizontalLines) + 1 - CUline
                            SourceGlass.Questions("Horizontal Specify " & intZigZagBars).SetCurrentFloatValueAndAnsweredBy((SourceGlass.StartY + SourceGlass.Height) - arrHorizontalLines(CUline), AnsweredBy.Rule)
                        End If
                    Next

                Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                    Dim BasePointX, BasePointY, LastPointY, BaseHeight, BaseWidth As Single

                    Select Case strCustomSpecType
                        Case "CL Coordinates from OS Glass (Continuous)"
                            BasePointX = SourceGlass.StartX
                            BasePointY = SourceGlass.StartY
                            BaseWidth = SourceGlass.Width
                            BaseHeight = SourceGlass.Height

                        Case "CL Coordinates from OS Unit (Continuous)"
                            BasePointX = Me.window.StartX
                            BasePointY = Me.window.StartY
                            BaseWidth = Me.window.Width
                            BaseHeight = Me.window.Height

                    End Select

                    For CUline = 1 To UBound(arrHorizontalLines)
                        If InStr(strCustomSpecDirection, "Bottom to Top") > 0 Then
                            intZigZagBars = CUline
                        Else
                            intZigZagBars = UBound(arrHorizontalLines) + 2 - CUline
                        End If

                        If CUline = 1 Then
                            SourceGlass.Questions("Horizontal Specify " & intZigZagBars).SetCurrentFloatValueAndAnsweredBy(arrHorizontalLines(CUline) - BasePointY, AnsweredBy.Rule)
                        Else
                            SourceGlass.Questions("Horizontal Specify " & intZigZagBars).SetCurrentFloatValueAndAnsweredBy(arrHorizontalLines(CUline) - LastPointY, AnsweredBy.Rule)
                        End If

                        If CUline = UBound(arrHorizontalLines) Then
                            If (InStr(strCustomSpecDirection, "Bottom to Top") > 0) Then
                                SourceGlass.Questions("Horizontal Specify " & intZigZagBars + 1).SetCurrentFloatValueAndAnsweredBy(BasePointY + BaseHeight - arrHorizontalLines(CUline), AnsweredBy.Rule)
                            Else
                                SourceGlass.Questions("Horizontal Specify " & intZigZagBars - 1).SetCurrentFloatValueAndAnsweredBy(BasePointY + BaseHeight - arrHorizontalLines(CUline), AnsweredBy.Rule)
                            End If
                        End If
                        LastPointY = arrHorizontalLines(CUline)
                    Next

                Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                    Dim LastPointY As Single
                    ' Same numbering as the continuous case, with half a bar taken off at each
                    ' opening edge and a full bar between lines.
                    For CUline = 1 To UBound(arrHorizontalLines)
                        If InStr(strCustomSpecDirection, "Bottom to Top") > 0 Then
                            intZigZagBars = CUline
                        Else
                            intZigZagBars = UBound(arrHorizontalLines) + 2 - CUline
                        End If
                        If CUline = 1 Then
                            SourceGlass.Questions("Horizontal Specify " & intZigZagBars).SetCurrentFloatValueAndAnsweredBy(arrHorizontalLines(CUline) - sngDOStartY - sngIncompleteBarWidth / 2, AnsweredBy.Rule)
                        Else
                            SourceGlass.Questions("Horizontal Specify " & intZigZagBars).SetCurrentFloatValueAndAnsweredBy(arrHorizontalLines(CUline) - LastPointY - sngIncompleteBarWidth, AnsweredBy.Rule)
                        End If

                        If CUline = UBound(arrHorizontalLines) Then
                            If (InStr(strCustomSpecDirection, "Bottom to Top") > 0) Then
                                SourceGlass.Questions("Horizontal Specify " & intZigZagBars + 1).SetCurrentFloatValueAndAnsweredBy(sngDOStartY + sngDOHeight - arrHorizontalLines(CUline) - (sngIncompleteBarWidth / 2), AnsweredBy.Rule)
                            Else
                                SourceGlass.Questions("Horizontal Specify " & intZigZagBars - 1).SetCurrentFloatValueAndAnsweredBy(sngDOStartY + sngDOHeight - arrHorizontalLines(CUline) - (sngIncompleteBarWidth / 2), AnsweredBy.Rule)
                            End If
                        End If

                        ' In both directions this holds only at the last, highest-coordinate line:
                        ' bottom to top when the index equals both n and the loop counter, top to
                        ' bottom when the index is 2. The two gaps beside that line then grow by
                        ' half a bar each, so its thickness is not deducted; with thickness 1,
                        ' gaps 9 and 9.5 become 9.5 and 10.
                        If ((bottomrectangle) AndAlso ((intZigZagBars = UBound(arrHorizontalLines) And intZigZagBars = CUline) _
                        Or (intZigZagBars <> CUline And (intZigZagBars - 1) = 1))) Then
                            SourceGlass.Questions("Horizontal Specify " & intZigZagBars).CurrentFloatValue += sngIncompleteBarWidth / 2
                            If InStr(strCustomSpecDirection, "Bottom to Top") > 0 Then
                                SourceGlass.Questions("Horizontal Specify " & intZigZagBars + 1).CurrentFloatValue += sngIncompleteBarWidth / 2
                            Else
                                SourceGlass.Questions("Horizontal Specify " & intZigZagBars - 1).CurrentFloatValue += sngIncompleteBarWidth / 2
                            End If
                        End If
                        LastPointY = arrHorizontalLines(CUline)
                    Next
                Case "Hub(s) Width", "Outside to Outside"
                    'do not need to do anything to horizontal as was done for the vertical already.
            End Select


            'Load up values for a round bar layout


            If JoineryCustSpec.RoundBarLocationsTolerance <= 0 Then
                JoineryCustSpec.RoundBarLocationsTolerance = 0.03125
            End If
            total = 0
            ' Rounding is skipped when X locations come from the glass. However, any 'Vertical
            ' Changed' answer of 'True' switches that flag off on the joinery, so the values do
            ' get rounded. The scan stops at the first missing number.
            If JoineryCustSpec.RoundBarXLocationsfromGlass = True Then
                j = 1
                While SourceGlass.Questions("Vertical Changed " & j) IsNot Nothing
                    If SourceGlass.Questions("Vertical Changed " & j).CurrentStringValue = "True" Then
                        JoineryCustSpec.RoundBarXLocationsfromGlass = False
                        Exit While
                    End If
                    j += 1
                End While
            End If
            If JoineryCustSpec.RoundBarXLocationsfromGlass = False Then
                j = 1
                ' Walks the numbered questions until the first missing one; hidden questions are
                ' neither rounded nor counted in total.
                While SourceGlass.Questions("Vertical Specify " & j) IsNot Nothing
                    If SourceGlass.Questions("Vertical Specify " & j) IsNot Nothing Then
                        If SourceGlass.Questions("Vertical Specify " & j).Visible Then
                            ' CInt turns the tolerance into a whole number. Values below one half,
                            ' such as the default 0.03125, give 0 and take the RoundNearest
                            ' branch, while a tolerance of 2 or more acts as a count of decimal
                            ' places.
                            If CInt(JoineryCustSpec.RoundBarLocationsTolerance) > 0 Then 'set the increments that the round bar will be rounded too.
                                'make sure that fraction parts are fixed in these cases.
                                If InStr(CStr(SourceGlass.Questions("Vertical Specify " & j).CurrentFloatValue), ".") > 0 Then
                                    ' The value is rounded to one more decimal than the tolerance,
                                    ' and the string is then cut after that many decimals. Example
                                    ' with tolerance 2: 12.3456 rounds to 12.346 and is cut to
                                    ' 12.34. The '.' test expects values formatted with a period.
                                    str = CStr(CDbl(SourceGlass.Questions("Vertical Specify " & j).CurrentFloatValue))
                                    str = CStr(Math.Round(CSng(str), CInt(JoineryCustSpec.RoundBarLocationsTolerance) + 1))
                                    If InStr(str, ".") > 0 Then
                                        SourceGlass.Questions("Vertical Specify " & j).SetCurrentFloatValueAndAnsweredBy(CSng(Mid(str, 1, InStr(str, ".") + CInt(JoineryCustSpec.RoundBarLocationsTolerance))), AnsweredBy.Rule)
                                    Else
                                        SourceGlass.Questions("Vertical Specify " & j).SetCurrentFloatValueAndAnsweredBy(Convert.ToSingle(str), AnsweredBy.Rule)
                                    End If
                                End If
                                total = total + CSng(SourceGlass.Questions("Vertical Specify " & j).CurrentFloatValue)
                            Else
                                ' NEAREST rounds every visible value. LESSTHANEQUAL rounds only
                                ' those whose 'Vertical Changed' answer is 'False' in any letter
                                ' case, keeping user-changed values as entered. With any other
                                ' rounding mode, a value is neither rounded nor added to total.
                                If JoineryCustSpec.CustomSpecifyRounding = BasePatternLibrary.RoundEnum.NEAREST Then
                                    SourceGlass.Questions("Vertical Specify " & j).SetCurrentFloatValueAndAnsweredBy(PatternLibrary.RoundNearest(SourceGlass.Questions("Vertical Specify " & j).CurrentFloatValue, JoineryCustSpec.RoundBarLocationsTolerance), AnsweredBy.Rule)
                                    total = total + CSng(SourceGlass.Questions("Vertical Specify " & j).CurrentFloatValue)
                                ElseIf JoineryCustSpec.CustomSpecifyRounding = BasePatternLibrary.RoundEnum.LESSTHANEQUAL Then
                                    If UCase(SourceGlass.Questions("Vertical Changed " & j).CurrentStringValue) = UCase("False") Then
                                        SourceGlass.Questions("Vertical Specify " & j).SetCurrentFloatValueAndAnsweredBy(PatternLibrary.RoundNearest(SourceGlass.Questions("Vertical Specify " & j).CurrentFloatValue, JoineryCustSpec.RoundBarLocationsTolerance), AnsweredBy.Rule)
                                    End If
                                    total = total + CSng(SourceGlass.Questions("Vertical Specify " & j).CurrentFloatValue)
                                End If
                            End If

                        End If
                    End If
                    j += 1
                End While
            End If
            strCustomSpecType = SourceGlass.Questions("Custom Specify Type").CurrentStringValue
            ' The remainder step runs only when the whole-number tolerance is 0, and only for the
            ' continuous types, whose values together span the full width, so the rounded values
            ' should add back up to it.
            If CInt(JoineryCustSpec.RoundBarLocationsTolerance) = 0 Then 'dont do this case if we are using tolerance.
                'dealing with cust spec of 'Q Coordinates from OS Glass (Continuous)' or 'Q Coordinates from OS Unit'
                Select Case strCustomSpecType
                    Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                        ' The test is on the sum, not the remainder: total becomes width minus the
                        ' sum, which is negative when rounding went up and then shrinks the values
                        ' it is added to. Example: width 30 and rounded values summing to 29.97
                        ' leave 0.03.
                        If total > 0 Then
                            Select Case strCustomSpecType
                                Case "CL Coordinates from OS Glass (Continuous)"
                                    total = SourceGlass.Width - total
                                Case "CL Coordinates from OS Unit (Continuous)"
                                    total = Me.window.Width - total
                            End Select

                            'now that we have the total left over.
                            'Hories currently being sat
                            Dim horiztotal As Integer
                            Dim thishoriz As Integer
                            ' With the TOTAL reference, the last question number is 'Number Wide'
                            ' plus one; otherwise it is 'Number Wide' itself.
                            If JoineryCustSpec.WideHighReference = BasePatternLibrary.WideHighReference.TOTAL Then
                                horiztotal = SourceGlass.Questions("Number Wide").CurrentFloatValue + 1
                            Else
                                horiztotal = SourceGlass.Questions("Number Wide").CurrentFloatValue
                            End If

                            'is the last one changed or the on we are doing calced ?
                            ' we only do this check if the custom spec is set to stop.
                            If ((SourceGlass.Questions("Vertical Changed 1").CurrentStringValue = "True") Or (SourceGlass.Questions("Vertical Changed " & horiztotal).CurrentStringValue = "True")) And JoineryCustSpec.CustomSpecifyRounding <> BasePatternLibrary.RoundEnum.NEAREST Then
                                'work out how any horiz controls are te be sat to the left over 'total' value 
                                Dim totalSpaces As Integer = 0
                                ' When the first or last value was changed by the user and
                                ' rounding is not NEAREST, the remainder is split evenly over the
                                ' unchanged questions up to the last number; 0.03 over three
                                ' unchanged values adds 0.01 each. If every one is changed,
                                ' nothing is added.
                                For thishoriz = 1 To horiztotal
                                    If SourceGlass.Questions("Vertical Changed " & thishoriz).CurrentStringValue = "True" Then
                                    Else
                                        totalSpaces = totalSpaces + 1
                                    End If
                                Next

                                If totalSpaces > 0 Then ' so there is still a vert we can add the left over total to
                                    total = total / totalSpaces    'split what we have left
                                    For thishoriz = 1 To horiztotal
                                        If SourceGlass.Questions("Vertical Changed " & thishoriz).CurrentStringValue = "True" Then
                                        Else
                                            SourceGlass.Questions("Vertical Specify " & thishoriz).CurrentFloatValue += total
                                        End If
                                    Next
                                End If
                            Else
                                ' Otherwise half the remainder goes to each end value, such as
                                ' 0.015 to Specify 1 and to the last one, leaving the inner values
                                ' as rounded.
                                SourceGlass.Questions("Vertical Specify 1").CurrentFloatValue += total / 2
                                SourceGlass.Questions("Vertical Specify " & horiztotal).CurrentFloatValue += total / 2
                            End If
                        End If
                End Select
            End If

            'reset total
            total = 0
            'do horizontal
            If JoineryCustSpec.RoundBarYLocationsfromGlass = True Then
                ' Mirror of the vertical pass over the 'Horizontal Changed' and 'Horizontal
                ' Specify' questions; total was reset so the horizontal remainder is computed on
                ' its own.
                j = 1
                While SourceGlass.Questions("Horizontal Changed " & j) IsNot Nothing
                    If SourceGlass.Questions("Horizontal Changed " & j).CurrentStringValue = "True" Then
                        JoineryCustSpec.RoundBarYLocationsfromGlass = False
                        Exit While
                    End If
                    j += 1
                End While
            End If
            If JoineryCustSpec.RoundBarYLocationsfromGlass = False Then
                j = 1
                While SourceGlass.Questions("Horizontal Specify " & j) IsNot Nothing
                    If SourceGlass.Questions("Horizontal Specify " & j) IsNot Nothing Then
                        If SourceGlass.Questions("Horizontal Specify " & j).Visible Then
                            If CInt(JoineryCustSpec.RoundBarLocationsTolerance) > 0 Then
                                If InStr(CStr(SourceGlass.Questions("Horizontal Specify " & j).CurrentFloatValue), ".") > 0 Then
                                    str = CStr(CDbl(SourceGlass.Questions("Horizontal Specify " & j).CurrentFloatValue))
                                    str = CStr(Math.Round(CSng(str), CInt(JoineryCustSpec.RoundBarLocationsTolerance) + 1))
                                    If InStr(str, ".") > 0 Then
                                        SourceGlass.Questions("Horizontal Specify " & j).SetCurrentFloatValueAndAnsweredBy(CSng(Mid(str, 1, InStr(str, ".") + CInt(JoineryCustSpec.RoundBarLocationsTolerance))), AnsweredBy.Rule)
                                    Else
                                        SourceGlass.Questions("Horizontal Specify " & j).SetCurrentFloatValueAndAnsweredBy(Convert.ToSingle(str), AnsweredBy.Rule)
                                    End If
                                End If
                                total = total + CSng(SourceGlass.Questions("Horizontal Specify " & j).CurrentFloatValue)
                            Else
                                If JoineryCustSpec.CustomSpecifyRounding = BasePatternLibrary.RoundEnum.NEAREST Then
                                    SourceGlass.Questions("Horizontal Specify " & j).SetCurrentFloatValueAndAnsweredBy(PatternLibrary.RoundNearest(SourceGlass.Questions("Horizontal Specify " & j).CurrentFloatValue, JoineryCustSpec.RoundBarLocationsTolerance), AnsweredBy.Rule)
                                    total = total + CSng(SourceGlass.Questions("Horizontal Specify " & j).CurrentFloatValue)
                                ElseIf JoineryCustSpec.CustomSpecifyRounding = BasePatternLibrary.RoundEnum.LESSTHANEQUAL Then
                                    If UCase(SourceGlass.Questions("Horizontal Changed " & j).CurrentStringValue) = UCase("False") Then
                                        SourceGlass.Questions("Horizontal Specify " & j).SetCurrentFloatValueAndAnsweredBy(PatternLibrary.RoundNearest(SourceGlass.Questions("Horizontal Specify " & j).CurrentFloatValue, JoineryCustSpec.RoundBarLocationsTolerance), AnsweredBy.Rule)
                                    End If
                                    total = total + CSng(SourceGlass.Questions("Horizontal Specify " & j).CurrentFloatValue)
                                End If
                            End If
                        End If
                    End If
                    j += 1
                End While
            End If

            ' Unlike the vertical remainder step, the hub types are replaced here by the lower
            ' rectangle type, so a lower rectangle specified as continuous gets its horizontal
            ' remainder distributed.
            If strCustomSpecType = "Hub(s) Width" Or strCustomSpecType = "Outside to Outside" Then
                strCustomSpecType = SourceGlass.Questions("Lower Rectangle Specify Type").CurrentStringValue
            End If

            If CInt(JoineryCustSpec.RoundBarLocationsTolerance) = 0 Then 'total must be greater than 0
                Select Case strCustomSpecType
                    Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                        If total > 0 Then
                            Select Case strCustomSpecType
                                Case "CL Coordinates from OS Glass (Continuous)"
                                    total = SourceGlass.Height - total
                                Case "CL Coordinates from OS Unit (Continuous)"
                                    total = Me.window.Height - total
                            End Select

                            Dim horiztotal As Integer
                            Dim thishoriz As Integer
                            ' same as above except vert has been altered to horiztotal
                            horiztotal = SourceGlass.Questions("Number High").CurrentFloatValue + 1

                            ' The last number is always 'Number High' plus one here, without the
                            ' WideHighReference test used on the vertical side; the split then
                            ' follows the same rules as the vertical remainder.
                            If ((SourceGlass.Questions("Horizontal Changed 1").CurrentStringValue = "True") Or (SourceGlass.Questions("Horizontal Changed " & horiztotal).CurrentStringValue = "True")) And JoineryCustSpec.CustomSpecifyRounding <> BasePatternLibrary.RoundEnum.NEAREST Then
                                Dim totalSpaces As Integer = 0
                                For thishoriz = 1 To horiztotal
                                    If SourceGlass.Questions("Horizontal Changed " & thishoriz).CurrentStringValue = "True" Then
                                    Else
                                        totalSpaces = totalSpaces + 1
                                    End If
                                Next

                                If totalSpaces > 0 Then ' so there is still a vert we can add the left over total to
                                    total = total / totalSpaces    'split what we have left
                                    For thishoriz = 1 To horiztotal
                                        If SourceGlass.Questions("Horizontal Changed " & thishoriz).CurrentStringValue = "True" Then
                                        Else
                                            SourceGlass.Questions("Horizontal Specify " & thishoriz).CurrentFloatValue += total
                                        End If
                                    Next
                                End If
                            Else
                                SourceGlass.Questions("Horizontal Specify 1").CurrentFloatValue += total / 2
                                SourceGlass.Questions("Horizontal Specify " & horiztotal).CurrentFloatValue += total / 2
                            End If
                        End If
                End Select
            End If
        End If

        ' Puts back the division start point and the four offsets saved before the override, so
        ' the joinery leaves this method with its own values; this runs even when no 'Custom
        ' Specify Type' question exists.
        If custback Then
            JoineryCustSpec.DivisionStartPoint = dsp
            JoineryCustSpec.LightSpeed_HeadOffset = Head_LS_off
            JoineryCustSpec.LightSpeed_LeftOffset = left_LS_off
            JoineryCustSpec.LightSpeed_SillOffset = sill_LS_off
            JoineryCustSpec.LightSpeed_RightOffset = right_LS_off
        End If

    End Sub
#End Region

End Class
