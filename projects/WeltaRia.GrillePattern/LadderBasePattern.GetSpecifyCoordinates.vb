' Computes user-specified grille bar centerline positions for one glass, reading the "Custom
' Specify" questions on the glass and turning them into absolute coordinates.
' GetSpecifyCoordinates first works out the daylight opening and bar counts from the joinery
' settings, then fills the horizontal bar array, the vertical bar array and the optional lower
' vertical bar array in turn. Each array is computed only when at least one matching "Changed"
' question is "True"; otherwise it comes back as Nothing. When a daylight-opening type must be
' treated as true DLO, the joinery offsets are overridden for the duration of the call and put
' back at the end.
Imports System.Collections.Generic
Imports ZALDETIA.BaseInterface
Imports ZALDETIA.BusinessLayer
Imports ZALDETIA.WindowClassLibrary

Partial Public MustInherit Class LadderBasePattern
    Inherits PatternLibrary

#Region "GetSpecifyCoordinates"
    ''' <summary>
    ''' Outputs go through the ByRef arrays: BarYCoords holds horizontal bar Y centerlines,
    ''' BarXCoords holds vertical bar X centerlines and BarLowerXCoords holds lower vertical bar X
    ''' centerlines. The caller's arrays are replaced, not appended to. A Nothing array on return
    ''' means the user changed nothing in that direction.
    ''' </summary>
    Public Overridable Sub GetSpecifyCoordinates(ByVal oGlass As WeltaRia.Glass, ByRef BarXCoords() As Single, ByRef BarYCoords() As Single, Optional ByRef BarLowerXCoords() As Single = Nothing)
        ' The division start point and the four LightSpeed offsets are copied into locals before
        ' any override, so that the restore block at the end can put back exactly what was there.
        Dim joineryInfo As JoineryInfoLadder = GetJoineryTypeForPatternLadder(oGlass)
        Dim divStartPoint As BasePatternLibrary.DivisionStartPointEnum = joineryInfo.DivisionStartPoint
        Dim lightOffsetHead As Single = joineryInfo.LightSpeed_HeadOffset
        Dim lightOffsetLeft As Single = joineryInfo.LightSpeed_LeftOffset
        Dim lightOffsetSill As Single = joineryInfo.LightSpeed_SillOffset
        Dim lightOffsetRight As Single = joineryInfo.LightSpeed_RightOffset
        Dim resetOffset As Boolean = False
        'Changes for Daylight Opening type, need to assume DO is True DO while Bar calculation and place the bar depending on positon of check box
        Dim shouldUseTrueDLOOffset As Boolean = ShouldCustomSpecifyDLOTypesUseTrueDLO(oGlass, joineryInfo)

        ' Forces a full-size, zero-offset layout on the joinery object so the daylight opening
        ' helpers below measure a true DLO. Setting resetOffset is what triggers the restore at
        ' the end; if the method exits early through an exception, the overrides stay on the
        ' object.
        If shouldUseTrueDLOOffset Then
            joineryInfo.DivisionStartPoint = BasePatternLibrary.DivisionStartPointEnum.FullSize
            joineryInfo.LightSpeed_HeadOffset = 0.0F
            joineryInfo.LightSpeed_LeftOffset = 0.0F
            joineryInfo.LightSpeed_SillOffset = 0.0F
            joineryInfo.LightSpeed_RightOffset = 0.0F
            resetOffset = True
        End If
        Dim daylightOpeningHeight As Single
        Dim daylightOpeningWidth As Single
        Dim daylightOpeningStartX As Single
        Dim daylightOpeningStartY As Single
        Dim dblBarThickness As Single
        'get Dayligth opening height and width
        GetDOWidth(oGlass, Me.window, daylightOpeningStartX, daylightOpeningWidth, joineryInfo)
        GetDOHeight(oGlass, Me.window, daylightOpeningStartY, daylightOpeningHeight, joineryInfo)

        Dim numberOfBars As Integer
        Dim numberOfHorizontalBars As Integer
        Dim numberOfVerticalBars As Integer
        'get number of bars
        GetDivisionWideHigh(oGlass, numberOfVerticalBars, numberOfHorizontalBars, numberOfBars)
        GetDivisionWideHigh(oGlass, numberOfVerticalBars, numberOfHorizontalBars, True, numberOfBars)

        ' An upper bound of count - 2 gives count - 1 entries; for example, 4 vertical divisions
        ' give 3 bar slots. A count of 1 gives an empty array with UBound -1, which the UBound >=
        ' 0 guards further down skip.
        ReDim BarXCoords(numberOfVerticalBars - 2)

        ' The lower array is resized only when there are at least two lower divisions. Otherwise
        ' it keeps whatever the caller passed in, which is Nothing by default.
        If numberOfBars - 2 >= 0 Then ReDim BarLowerXCoords(numberOfBars - 2)
        ReDim BarYCoords(numberOfHorizontalBars - 2)

        ' A single uniform bar thickness. It is used for the lower bars' daylight-opening spacing,
        ' where no per-bar thickness list is consulted.
        dblBarThickness = Me.Grilleapp.BarThickness
        Dim iNumberOfActualWideBars As Integer
        Dim iNumberOfActualHighBars As Integer
        'Get Number Of Actual Wide , high and Lower Bars 
        GetDivisionWideHigh(oGlass, iNumberOfActualWideBars, iNumberOfActualHighBars, False, numberOfBars)

        Dim horizontalbarThickness() As Single
        Dim verticalbarThickness() As Single

        ' These per-bar thickness arrays are the fallback whenever
        ' GetActualBarThicknessAndLocation returns Nothing.
        verticalbarThickness = getBarthickness(oGlass, "Vertical", iNumberOfActualWideBars, False)
        horizontalbarThickness = getBarthickness(oGlass, "Horizontal", iNumberOfActualHighBars, False)
        'DE2255 Renamed the "CL Coordinates from Daylight Opening" choice to "Daylight Opening (Left to Right, Top to Bottom)"
        'DE2255 start

        Dim bIsHorizontalChanged As Boolean = False
        ' The selected custom specify type picks which reference frame the entered values are
        ' measured from: window, glass, daylight opening, or symmetric about the window center.
        Dim sCustomType As String = oGlass.Questions.Item("Custom Specify Type").CurrentStringValue
        Dim sCustomDirection As String

        ' When there is no direction question, the direction is derived from the type. Only the
        ' "(Left to Right, Top to Bottom)" daylight type defaults to top-to-bottom; every other
        ' type measures bottom to top.
        If oGlass.Questions.Item("Custom Specify Direction") IsNot Nothing Then
            sCustomDirection = oGlass.Questions.Item("Custom Specify Direction").CurrentStringValue
        Else
            If sCustomType = "Daylight Opening (Left to Right, Top to Bottom)" Then
                sCustomDirection = "Left to Right, Top to Bottom"
            Else
                sCustomDirection = "Left to Right, Bottom to Top"
            End If
        End If


        ' This decides whether any horizontal value was edited. The absolute types check one
        ' "Horizontal Changed n" per bar. The continuous, daylight and hub types check one
        ' question beyond the last bar. Any type not listed here leaves the flag False.
        Select Case sCustomType

            Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
                For i As Integer = 0 To UBound(BarYCoords)
                    ' Questions are numbered from 1, so slot i maps to question i + 1. The
                    ' comparison is against the literal string "True", not a Boolean.
                    If oGlass.Questions.Item("Horizontal Changed " & i + 1).CurrentStringValue = "True" Then
                        bIsHorizontalChanged = True
                        Exit For
                    End If
                Next
            Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)", "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "Hub(s) Width", "Outside to Outside"
                For i As Integer = 0 To UBound(BarYCoords) + 1
                    If oGlass.Questions.Item("Horizontal Changed " & i + 1).CurrentStringValue = "True" Then
                        bIsHorizontalChanged = True
                        Exit For
                    End If
                Next
        End Select
        ' Returning Nothing rather than an empty or zero-filled array signals that no horizontal
        ' overrides exist. It also skips all the horizontal computation below.
        If Not bIsHorizontalChanged Then
            BarYCoords = Nothing
        End If

        'DE2255 end

        If Not BarYCoords Is Nothing Then
            ' Guards against the zero-length array produced when there is only one horizontal
            ' division.
            If UBound(BarYCoords) >= 0 Then

                Select Case sCustomType
                    ' These values are absolute offsets from the window's top reference, StartY.
                    ' Each bar is independent of the others.
                    Case "CL Coordinates from OS Unit"
                        For i As Integer = 0 To UBound(BarYCoords)
                            BarYCoords(i) = oGlass.Questions.Item("Horizontal Specify " & i + 1).CurrentFloatValue + window.StartY
                        Next
                    Case "CL Coordinates from OS Glass (Baseline)"
                        For i As Integer = 0 To UBound(BarYCoords)
                            BarYCoords(i) = oGlass.Questions.Item("Horizontal Specify " & i + 1).CurrentFloatValue + oGlass.StartY
                        Next
                    ' Continuous types accumulate the values: the first is an offset from the
                    ' glass start and each later one is a gap from the previous bar. For example,
                    ' StartY 10 with values 5, 7 and 3 gives 15, 22 and 25.
                    Case "CL Coordinates from OS Glass (Continuous)"
                        BarYCoords(0) = oGlass.StartY + oGlass.Questions.Item("Horizontal Specify 1").CurrentFloatValue
                        For i As Integer = 1 To UBound(BarYCoords)
                            BarYCoords(i) = BarYCoords(i - 1) + oGlass.Questions.Item("Horizontal Specify " & i + 1).CurrentFloatValue
                        Next
                    Case "CL Coordinates from OS Unit (Continuous)"
                        BarYCoords(0) = window.StartY + oGlass.Questions.Item("Horizontal Specify 1").CurrentFloatValue
                        For i As Integer = 1 To UBound(BarYCoords)
                            BarYCoords(i) = BarYCoords(i - 1) + oGlass.Questions.Item("Horizontal Specify " & i + 1).CurrentFloatValue
                        Next
                    ' Here each entered value is a clear gap between bar edges (or between the DO
                    ' edge and the first bar). Half of each neighbouring bar's thickness is
                    ' therefore added to reach centerlines.
                    Case "Daylight Opening", "CL Coordinates from Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                        Dim lstBarThicknessAndLocationHorizontal As List(Of BarToThickness) = New List(Of BarToThickness)()
                        lstBarThicknessAndLocationHorizontal = GetActualBarThicknessAndLocation(oGlass, joineryInfo, "Horizontal", iNumberOfActualHighBars, BarYCoords.Length, horizontalbarThickness, Nothing, False)
                        Dim dblCurrentBarThickness As Single = 0.0F
                        Dim dblPreviousBarThickness As Single = 0.0F
                        If Not lstBarThicknessAndLocationHorizontal Is Nothing Then
                            ' For top-to-bottom entry the thickness list is reversed so that entry
                            ' 0 belongs to the first bar measured. This keeps the thicknesses
                            ' aligned with the mirroring applied further down.
                            If sCustomDirection.Contains("Top to Bottom") Then lstBarThicknessAndLocationHorizontal.Reverse()
                        End If
                        ' The per-bar array supplies the starting thickness, and the list entry
                        ' replaces it when a list was returned.
                        dblPreviousBarThickness = horizontalbarThickness(0)
                        If Not lstBarThicknessAndLocationHorizontal Is Nothing Then
                            dblPreviousBarThickness = lstBarThicknessAndLocationHorizontal(0).BarThickness
                        End If

                        ' Example: a DO starting at 20, a first value of 30 and a bar 1 thick
                        ' gives 20 + 30 + 0.5 = 50.5.
                        BarYCoords(0) = daylightOpeningStartY + oGlass.Questions.Item("Horizontal Specify 1").CurrentFloatValue + dblPreviousBarThickness / 2
                        For i As Integer = 1 To UBound(BarYCoords)
                            dblCurrentBarThickness = horizontalbarThickness(i)
                            dblPreviousBarThickness = horizontalbarThickness(i - 1)
                            If Not lstBarThicknessAndLocationHorizontal Is Nothing Then
                                dblCurrentBarThickness = lstBarThicknessAndLocationHorizontal(i).BarThickness
                                dblPreviousBarThickness = lstBarThicknessAndLocationHorizontal(i - 1).BarThickness
                            End If
                            ' Continuing the example, a second value of 10 between two bars 1
                            ' thick gives 50.5 + 0.5 + 10 + 0.5 = 61.5.
                            BarYCoords(i) = BarYCoords(i - 1) + dblPreviousBarThickness / 2 + oGlass.Questions.Item("Horizontal Specify " & i + 1).CurrentFloatValue + dblCurrentBarThickness / 2
                        Next
                    ' Bars are placed in pairs mirrored about the window's vertical center, and
                    ' "Horizontal Specify k" is the spacing of the k-th pair counted outward from
                    ' the center. At least two slots are needed to form a pair.
                    Case "Hub(s) Width", "Outside to Outside"
                        If (UBound(BarYCoords) >= 1) Then
                            Dim dblNextBarFabricationOffset As Single = 0.0F
                            If sCustomType = "Outside to Outside" Then dblNextBarFabricationOffset = dblBarThickness
                            Dim lstBarThicknessAndLocationHorizontal As List(Of BarToThickness) = New List(Of BarToThickness)
                            lstBarThicknessAndLocationHorizontal = GetActualBarThicknessAndLocation(oGlass, joineryInfo, "Horizontal", iNumberOfActualHighBars, BarYCoords.Length, horizontalbarThickness, Nothing, False)
                            Dim dblPrevBarFabricationOffset As Single = 0.0F
                            Dim dblNextBarFabricationOffset_Calc As Single = 0.0F
                            Dim currBarNumber As Integer
                            Dim barTrueNumber As Integer
                            ' barTrueNumber is the number of symmetric pairs. With N divisions
                            ' there are N - 1 bars. When N - 1 is odd, the middle bar is left out
                            ' of the pairs and placed separately below. Both branches divide an
                            ' even number, so the result is exact.
                            If (numberOfHorizontalBars - 1) Mod 2 = 1 Then
                                barTrueNumber = (numberOfHorizontalBars - 2) / 2
                            Else
                                barTrueNumber = ((numberOfHorizontalBars) - 1) / 2
                            End If
                            currBarNumber = barTrueNumber
                            ' Pairs are filled from the outside in, while currBarNumber counts
                            ' down. For example, with 5 divisions (4 bars), iteration 1 fills
                            ' slots 0 and 3 from question 2, and iteration 2 fills slots 1 and 2
                            ' from question 1.
                            For i As Integer = 1 To barTrueNumber
                                ' For "Outside to Outside", the entered spacing runs edge to edge.
                                ' Half of each paired bar's thickness is subtracted to convert it
                                ' to a centerline spacing. For "Hub(s) Width", or when no list is
                                ' returned, these offsets stay 0.
                                If Not lstBarThicknessAndLocationHorizontal Is Nothing = True AndAlso sCustomType = "Outside to Outside" Then
                                    dblPrevBarFabricationOffset = lstBarThicknessAndLocationHorizontal(i - 1).BarThickness
                                    dblNextBarFabricationOffset_Calc = lstBarThicknessAndLocationHorizontal(UBound(BarYCoords) - (i - 1)).BarThickness
                                End If
                                ' This is the center minus half the spacing. For example, with
                                ' StartY 0, Height 100 and a spacing of 60, the bars land at 20
                                ' and 80. StartY is subtracted straight away so the zero check
                                ' below works relative to the window.
                                BarYCoords(i - 1) = window.StartY + window.Height / 2 - (oGlass.Questions.Item("Horizontal Specify " & currBarNumber).CurrentFloatValue - (dblNextBarFabricationOffset_Calc / 2 + dblPrevBarFabricationOffset / 2)) / 2
                                BarYCoords(i - 1) -= window.StartY
                                BarYCoords(UBound(BarYCoords) - (i - 1)) = window.StartY + window.Height / 2 + (oGlass.Questions.Item("Horizontal Specify " & currBarNumber).CurrentFloatValue - (dblNextBarFabricationOffset_Calc / 2 + dblPrevBarFabricationOffset / 2)) / 2
                                BarYCoords(UBound(BarYCoords) - (i - 1)) -= window.StartY
                                currBarNumber -= 1
                            Next i
                            ' A slot still at 0 from the ReDim is the unpaired middle bar of an
                            ' odd bar count; it is put at half the window height. Slot 0 is always
                            ' filled by the first pair, so the loop starts at 1.
                            For i As Integer = 1 To UBound(BarYCoords)
                                If (BarYCoords(i) <= 0) Then
                                    BarYCoords(i) = window.Height / 2
                                End If
                            Next

                            ' This re-adds the window origin removed above, giving absolute
                            ' coordinates like the other types.
                            For i As Integer = 0 To UBound(BarYCoords)
                                BarYCoords(i) += window.StartY
                            Next
                        End If

                End Select

                ' Top-to-bottom values are mirrored within the type's own reference frame. For
                ' example, with window StartY 0 and Height 100, a bar at 30 becomes 70. The
                ' substring tests run in order, so the continuous OS Unit type matches "OS Unit"
                ' and both glass types match "Glass". Hub and outside types match none and are not
                ' mirrored. Entries at 0 or below are skipped.
                If InStr(sCustomDirection, "Top to Bottom") > 0 Then
                    For i As Integer = 0 To UBound(BarYCoords)
                        If BarYCoords(i) > 0 Then
                            If (InStr(sCustomType, "OS Unit") > 0) Then
                                BarYCoords(i) = window.StartY + window.Height - (BarYCoords(i) - window.StartY)
                            ElseIf (InStr(sCustomType, "Glass") > 0) Then
                                BarYCoords(i) = oGlass.StartY + oGlass.Height - (BarYCoords(i) - oGlass.StartY)
                            ElseIf (InStr(sCustomType, "Daylight Opening") > 0) Then
                                BarYCoords(i) = daylightOpeningStartY + daylightOpeningHeight - (BarYCoords(i) - daylightOpeningStartY)
                            End If
                        End If
                    Next i
                End If
                ' Lower-sash prairie and bottom-only ladders are reflected within the daylight
                ' opening. Both branches apply the same formula. For a daylight-opening type that
                ' was already mirrored for top-to-bottom, this second reflection cancels the
                ' first.
                If joineryInfo.LadderType = LadderType.LowerSashPrairie Or joineryInfo.LadderType = LadderType.BottomOnly Then
                    For i As Integer = 0 To UBound(BarYCoords)
                        If joineryInfo.LadderType = LadderType.BottomOnly Then
                            BarYCoords(i) = daylightOpeningStartY + daylightOpeningHeight - (BarYCoords(i) - daylightOpeningStartY)
                        Else
                            BarYCoords(i) = daylightOpeningStartY + daylightOpeningHeight - (BarYCoords(i) - daylightOpeningStartY)
                        End If
                    Next i
                End If
                'DE2295 End

            End If
        End If


        ' This is vertical change detection. Unlike the horizontal check it does not exit early,
        ' but the result is the same. The lower bars feed the same flag, so a change to either set
        ' keeps both arrays.
        Dim bIsVerticalChanged As Boolean = False
        Select Case sCustomType

            Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
                ' Absolute types check exactly one question per bar, for both the upper and the
                ' lower bars.
                For i As Integer = 0 To UBound(BarXCoords)
                    If oGlass.Questions.Item("Vertical Changed " & i + 1).CurrentStringValue = "True" Then
                        bIsVerticalChanged = True
                    End If
                Next
                If BarLowerXCoords IsNot Nothing Then
                    For i As Integer = 0 To UBound(BarLowerXCoords)
                        If oGlass.Questions.Item("Lower Vertical Changed " & i + 1).CurrentStringValue = "True" Then
                            bIsVerticalChanged = True
                        End If
                    Next
                End If
            Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)", "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                ' Continuous and daylight types check one "Changed" question past the last bar,
                ' matching the horizontal check. Hub and outside types below do not check the
                ' extra one.
                For i As Integer = 0 To UBound(BarXCoords) + 1
                    If oGlass.Questions.Item("Vertical Changed " & i + 1).CurrentStringValue = "True" Then
                        bIsVerticalChanged = True
                    End If
                Next

                If BarLowerXCoords IsNot Nothing Then
                    For i As Integer = 0 To UBound(BarLowerXCoords) + 1
                        If oGlass.Questions.Item("Lower Vertical Changed " & i + 1).CurrentStringValue = "True" Then
                            bIsVerticalChanged = True
                        End If
                    Next
                End If
            Case "Hub(s) Width", "Outside to Outside"

                For i As Integer = 0 To UBound(BarXCoords)
                    If oGlass.Questions.Item("Vertical Changed " & i + 1).CurrentStringValue = "True" Then
                        bIsVerticalChanged = True
                    End If
                Next

                If BarLowerXCoords IsNot Nothing Then
                    For i As Integer = 0 To UBound(BarLowerXCoords)
                        If oGlass.Questions.Item("Lower Vertical Changed " & i + 1).CurrentStringValue = "True" Then
                            bIsVerticalChanged = True
                        End If
                    Next
                End If

                'DE2255 end
        End Select
        ' Both X arrays are cleared together, so lower bars are never returned without the upper
        ' array also being computed.
        If Not bIsVerticalChanged Then
            BarXCoords = Nothing
            BarLowerXCoords = Nothing
        End If
        If Not BarXCoords Is Nothing Then
            If UBound(BarXCoords) >= 0 Then
                Select Case sCustomType

                    Case "CL Coordinates from OS Unit"
                        ' numberOfVerticalBars - 2 is the same bound BarXCoords was given at its
                        ' ReDim.
                        For i As Integer = 0 To numberOfVerticalBars - 2
                            BarXCoords(i) = oGlass.Questions.Item("Vertical Specify " & i + 1).CurrentFloatValue + window.StartX
                        Next
                    Case "CL Coordinates from OS Glass (Baseline)"
                        For i As Integer = 0 To numberOfVerticalBars - 2
                            BarXCoords(i) = oGlass.Questions.Item("Vertical Specify " & i + 1).CurrentFloatValue + oGlass.StartX
                        Next
                    ' The same accumulation as the horizontal continuous case: a start offset from
                    ' the glass left edge, then successive gaps.
                    Case "CL Coordinates from OS Glass (Continuous)"
                        BarXCoords(0) = oGlass.StartX + oGlass.Questions.Item("Vertical Specify 1").CurrentFloatValue
                        For i As Integer = 1 To UBound(BarXCoords)
                            BarXCoords(i) = BarXCoords(i - 1) + oGlass.Questions.Item("Vertical Specify " & i + 1).CurrentFloatValue
                        Next
                    Case "CL Coordinates from OS Unit (Continuous)"
                        BarXCoords(0) = window.StartX + oGlass.Questions.Item("Vertical Specify 1").CurrentFloatValue
                        For i As Integer = 1 To UBound(BarXCoords)
                            BarXCoords(i) = BarXCoords(i - 1) + oGlass.Questions.Item("Vertical Specify " & i + 1).CurrentFloatValue
                        Next

                    ' The same edge-gap-to-centerline arithmetic as the horizontal daylight case.
                    ' The thickness list is not reversed, and no left/right mirroring is applied
                    ' to X anywhere in this method.
                    Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from Daylight Opening"
                        'code start for PBI 64837

                        Dim lstBarThicknessAndLocation As List(Of BarToThickness) = New List(Of BarToThickness)
                        lstBarThicknessAndLocation = GetActualBarThicknessAndLocation(oGlass, joineryInfo, "Vertical", iNumberOfActualWideBars, BarXCoords.Length, verticalbarThickness, Nothing, False)
                        Dim dblCurrentBarThickness As Single = 0.0F
                        Dim dblPreviousBarThickness As Single = 0.0F
                        'code end for PBI 64837
                        dblCurrentBarThickness = verticalbarThickness(0)
                        If Not lstBarThicknessAndLocation Is Nothing = True Then
                            dblCurrentBarThickness = lstBarThicknessAndLocation(0).BarThickness
                        End If

                        ' For the first bar, only the near half of its own thickness is added to
                        ' the DO start plus the first gap.
                        BarXCoords(0) = daylightOpeningStartX + oGlass.Questions.Item("Vertical Specify 1").CurrentFloatValue + dblCurrentBarThickness / 2
                        For i As Integer = 1 To UBound(BarXCoords)
                            dblCurrentBarThickness = verticalbarThickness(i)
                            dblPreviousBarThickness = verticalbarThickness(i - 1)

                            If Not lstBarThicknessAndLocation Is Nothing = True Then
                                dblCurrentBarThickness = lstBarThicknessAndLocation(i).BarThickness
                                dblPreviousBarThickness = lstBarThicknessAndLocation(i - 1).BarThickness
                            End If
                            BarXCoords(i) = BarXCoords(i - 1) + dblPreviousBarThickness / 2 + oGlass.Questions.Item("Vertical Specify " & i + 1).CurrentFloatValue + dblCurrentBarThickness / 2
                        Next
                        'DE2255 end
                        'DE2295 start
                    Case "Hub(s) Width", "Outside to Outside"
                        ' This is the same pairwise placement about the window center used for
                        ' horizontal bars, now along the width, with the middle bar of an odd
                        ' count set to half the width.
                        If (UBound(BarXCoords) >= 1) Then
                            Dim dblNextBarFabricationOffset As Single = 0.0F
                            If sCustomType = "Outside to Outside" Then dblNextBarFabricationOffset = dblBarThickness
                            Dim lstBarThicknessAndLocation As List(Of BarToThickness) = New List(Of BarToThickness)
                            lstBarThicknessAndLocation = GetActualBarThicknessAndLocation(oGlass, joineryInfo, "Vertical", iNumberOfActualWideBars, BarXCoords.Length, verticalbarThickness, Nothing, False)
                            Dim dblPrevBarFabricationOffset As Single = 0.0F
                            Dim dblNextBarFabricationOffset_Calc As Single = 0.0F
                            Dim currBarNumber As Integer
                            Dim barTrueNumber As Integer
                            If (numberOfVerticalBars - 1) Mod 2 = 1 Then
                                barTrueNumber = (numberOfVerticalBars - 2) / 2
                            Else
                                barTrueNumber = ((numberOfVerticalBars) - 1) / 2
                            End If
                            currBarNumber = barTrueNumber
                            For i As Integer = 1 To barTrueNumber
                                If Not lstBarThicknessAndLocation Is Nothing = True AndAlso sCustomType = "Outside to Outside" Then
                                    dblPrevBarFabricationOffset = lstBarThicknessAndLocation(i - 1).BarThickness
                                    dblNextBarFabricationOffset_Calc = lstBarThicknessAndLocation(UBound(BarXCoords) - (i - 1)).BarThickness
                                End If
                                ' Example: with StartX 0, Width 80 and a pair spacing of 40, the
                                ' bars land at 20 and 60. StartX is subtracted so unfilled slots
                                ' read as 0 in the check that follows.
                                BarXCoords(i - 1) = window.StartX + window.Width / 2 - (oGlass.Questions.Item("Vertical Specify " & currBarNumber).CurrentFloatValue - (dblNextBarFabricationOffset_Calc / 2 + dblPrevBarFabricationOffset / 2)) / 2
                                BarXCoords(i - 1) -= window.StartX
                                BarXCoords(UBound(BarXCoords) - (i - 1)) = window.StartX + window.Width / 2 + (oGlass.Questions.Item("Vertical Specify " & currBarNumber).CurrentFloatValue - (dblNextBarFabricationOffset_Calc / 2 + dblPrevBarFabricationOffset / 2)) / 2
                                BarXCoords(UBound(BarXCoords) - (i - 1)) -= window.StartX
                                currBarNumber -= 1
                            Next i
                            For i As Integer = 1 To UBound(BarXCoords)
                                If (BarXCoords(i) <= 0) Then
                                    BarXCoords(i) = window.Width / 2
                                End If
                            Next
                            For i = 0 To UBound(BarXCoords)
                                BarXCoords(i) += window.StartX
                            Next
                        End If
                        'DE2295 end

                End Select
            End If
        End If
        ' Lower bars support only the absolute, continuous and daylight types. For hub and outside
        ' types the entries keep the values they already had.
        If Not BarLowerXCoords Is Nothing Then
            If UBound(BarLowerXCoords) >= 0 Then
                Select Case sCustomType


                    Case "CL Coordinates from OS Unit"
                        ' numberOfBars - 2 equals UBound(BarLowerXCoords) only when the array was
                        ' resized at the top. A caller-supplied array of another size would not
                        ' match this bound.
                        For i As Integer = 0 To numberOfBars - 2
                            BarLowerXCoords(i) = oGlass.Questions.Item("Lower Vertical Specify " & i + 1).CurrentFloatValue + window.StartX
                        Next
                    Case "CL Coordinates from OS Glass (Baseline)"
                        For i As Integer = 0 To numberOfBars - 2
                            BarLowerXCoords(i) = oGlass.Questions.Item("Lower Vertical Specify " & i + 1).CurrentFloatValue + oGlass.StartX
                        Next
                    Case "CL Coordinates from OS Glass (Continuous)"
                        BarLowerXCoords(0) = oGlass.StartX + oGlass.Questions.Item("Lower Vertical Specify 1").CurrentFloatValue
                        For i As Integer = 1 To UBound(BarLowerXCoords)
                            BarLowerXCoords(i) = BarLowerXCoords(i - 1) + oGlass.Questions.Item("Lower Vertical Specify " & i + 1).CurrentFloatValue
                        Next
                    Case "CL Coordinates from OS Unit (Continuous)"
                        BarLowerXCoords(0) = window.StartX + oGlass.Questions.Item("Lower Vertical Specify 1").CurrentFloatValue
                        For i As Integer = 1 To UBound(BarLowerXCoords)
                            BarLowerXCoords(i) = BarLowerXCoords(i - 1) + oGlass.Questions.Item("Lower Vertical Specify " & i + 1).CurrentFloatValue
                        Next

                    ' Unlike the upper bars, every lower bar uses the single Grilleapp thickness.
                    ' For example, with a DO start of 10, a thickness of 1 and values 20 and 15,
                    ' the bars land at 30.5 and 46.5.
                    Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from Daylight Opening"
                        BarLowerXCoords(0) = daylightOpeningStartX + oGlass.Questions.Item("Lower Vertical Specify 1").CurrentFloatValue + dblBarThickness / 2

                        For i As Integer = 1 To UBound(BarLowerXCoords)
                            BarLowerXCoords(i) = BarLowerXCoords(i - 1) + dblBarThickness / 2 + oGlass.Questions.Item("Lower Vertical Specify " & i + 1).CurrentFloatValue + dblBarThickness / 2
                        Next
                End Select
            End If
        End If

        ' This puts back the saved joinery settings so the true-DLO override does not carry over
        ' to later users of the same joinery object.
        If resetOffset Then
            joineryInfo.DivisionStartPoint = divStartPoint
            joineryInfo.LightSpeed_HeadOffset = lightOffsetHead
            joineryInfo.LightSpeed_LeftOffset = lightOffsetLeft
            joineryInfo.LightSpeed_SillOffset = lightOffsetSill
            joineryInfo.LightSpeed_RightOffset = lightOffsetRight
        End If
    End Sub
#End Region

End Class
