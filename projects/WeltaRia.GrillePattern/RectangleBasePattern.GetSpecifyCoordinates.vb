' Computes the centerline coordinates of specified grille bars for one glass lite, filling
' BarYCoords with horizontal-bar Y positions and BarXCoords with vertical-bar X positions from the
' glass's question answers. The single method first gets the daylight-opening offsets from
' GetDOWidth and GetDOHeight, sometimes with the joinery temporarily switched to a true daylight
' opening. It then sizes the arrays from the row and column counts. Each axis is filled only if a
' matching "Changed" question is "True"; otherwise that array is set to Nothing. The "Custom
' Specify Type" answer decides how each specify value becomes an absolute coordinate.
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.Interface
Imports ZALDETIA.RenderControl
Imports WeltaRia
Imports WindowClassLibrary

Partial Public MustInherit Class RectangleBasePattern
    Inherits PatternLibrary
#Region "Spec. Coords. & Bar Segments (New PPlus Specify)"
    ''' <summary>
    ''' Sets "BarYCoords" array for horizontal lites and "BarXCoords" array for vertical lites
    ''' </summary>
    ''' <param name="oGlass">Glass Object.</param>
    ''' <param name="BarXCoords">vertical Lite coordinates (?); to be returned</param>
    ''' <param name="BarYCoords">horizontal Lite coordinates (?); to be returned</param>
    ''' <remarks></remarks>
    Public Overridable Sub GetSpecifyCoordinates(ByVal oGlass As Glass, ByRef BarXCoords() As Double, ByRef BarYCoords() As Double)

        Dim NumWideAdjust As Single
        Dim NumHighAdjust As Single
        Dim DO_XOffset As Single
        Dim DO_YOffset As Single
        Dim dTotalWidth As Single
        Dim dTotalHeight As Single
        Dim BarThicknesses() As Single = Nothing
        Dim BarThickness As Single
        Dim bHeightDifference As Boolean
        Dim y As Integer
        Dim NumWide As Integer
        ' This same joinery value is passed to GetDOWidth, GetDOHeight and PopulateBarThicknesses,
        ' so the temporary start-point and offset changes below are what those calls see.
        Dim joinery As JoineryInfoRectangle = GetJoineryTypeForPatternRectangle(oGlass)
        Dim useTrueDlo As Boolean
        Dim NumHigh As Integer
        Dim i As Integer
        Dim bChanged_Division_StartPoint As Boolean
        Dim old_DivisionStartPoint As BasePatternLibrary.DivisionStartPointEnum

        'Store current joinery type.
        'Make "DivisionStartPoint" = day light opening while calling GetDoWidth/GetDoHeight
        'At the end reassigned previous joinery type to joinery type's start point.
        old_DivisionStartPoint = joinery.DivisionStartPoint
        ' The four LightSpeed offsets are saved here so they can be put back at the end after
        ' being zeroed for the true-DLO case.
        Dim lsOldHO As Single = joinery.LightSpeed_HeadOffset
        Dim lsOldLO As Single = joinery.LightSpeed_LeftOffset
        Dim lsOldSO As Single = joinery.LightSpeed_SillOffset
        Dim lsOldRO As Single = joinery.LightSpeed_RightOffset

        'If Custom Specify Type is "Daylight Opening" (and joinery type is "visual"?) -
        '1. Call GetDOWidth & GetDOHeight assuming joinery type's start point is day light opening being chosen. 
        '2. Change "DivisionStartPoint" of the joinery type to "0"; this makes "GetLWLH" call "GetDoWidth/GetDOHeight" functions assuming day light opening being chosen
        '3. Call "PopulateBarThicknesses" using the modified joinery type (start point as DaylightOpening), then call the "RectangleBasePattern.PopulateBarThicknesses"; this gets cp.points from PopulateBarThickness through the "shared function GetLWLH" and saves it to bar array of that joinery
        useTrueDlo = False
        ' When the check passes, the start point becomes TrueDLO and every LightSpeed offset
        ' becomes zero, so the offsets returned next are measured from the true daylight opening.
        ' useTrueDlo records that the saved values must be restored.
        If ShouldCustomSpecifyDLOTypesUseTrueDLO(oGlass, joinery) Then
            joinery.DivisionStartPoint = BasePatternLibrary.DivisionStartPointEnum.TrueDLO
            joinery.LightSpeed_HeadOffset = 0F
            joinery.LightSpeed_LeftOffset = 0F
            joinery.LightSpeed_SillOffset = 0F
            joinery.LightSpeed_RightOffset = 0F
            useTrueDlo = True
        End If

        ' Both calls fill DO_XOffset and DO_YOffset by reference; those offsets are the starting
        ' point for the Daylight Opening cases below.
        Me.GetDOWidth(oGlass, Me.window, DO_XOffset, dTotalWidth, joinery)
        Me.GetDOHeight(oGlass, Me.window, DO_YOffset, dTotalHeight, joinery)

        'Get the number of Rows and Columns
        NumWide = oGlass.Questions("Number Wide").CurrentFloatValue
        NumHigh = oGlass.Questions("Number High").CurrentFloatValue
        ' With a DivisionOpening reference each count is raised by one, so a "Number Wide" answer
        ' of 2 becomes 3 and gives two vertical bars.
        If joinery.WideHighReference = BasePatternLibrary.WideHighReference.DivisionOpening Then
            NumWide += 1
            NumHigh += 1
        End If

        'Redim the specifying arrays to the proper size based on the number of Rows and Columns
        If NumWide >= 2 Then
            ' There is one bar fewer than lites, so the upper bound is count minus 2; NumWide 3
            ' gives ReDim(1), two slots. Below 2 the array is not resized and stays as the caller
            ' passed it.
            ReDim BarXCoords(NumWide - 2)
        End If

        If NumHigh >= 2 Then
            ReDim BarYCoords(NumHigh - 2)
        End If

        Dim CustomSpecifydirection As String
        Dim CustomSpecifyType As String = oGlass.Questions("Custom Specify Type").CurrentStringValue
        ' If there is no direction question, the direction defaults to bottom-to-top, unless the
        ' type itself names the top-to-bottom daylight variant.
        If Not (oGlass.Questions("Custom Specify Direction") Is Nothing) Then
            CustomSpecifydirection = oGlass.Questions("Custom Specify Direction").CurrentStringValue
        Else
            CustomSpecifydirection = "Left to Right, Bottom to Top"
            If CustomSpecifyType = "Daylight Opening (Left to Right, Top to Bottom)" Then
                CustomSpecifydirection = "Left to Right, Top to Bottom"
            End If
        End If

        'Set YCoords for horizontal bars across the window
        BarThickness = Grilleapp.BarThickness
        bHeightDifference = False
        ' The Y array is kept only if some "Horizontal Changed n" answer is "True". The
        ' continuous, daylight and hub types also check question UBound+2, one past the bar count;
        ' the top-to-bottom daylight path reads that many specify answers.
        If Not IsNothing(BarYCoords) Then
            Select Case CustomSpecifyType
                Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
                    For i = 0 To UBound(BarYCoords)
                        If oGlass.Questions.Item("Horizontal Changed " & i + 1).CurrentStringValue = "True" Then
                            'Store PPlus Coordinates as CL coordinates
                            bHeightDifference = True
                        End If
                    Next
                Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)", "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "Hub(s) Width", "Outside to Outside"
                    For i = 0 To UBound(BarYCoords) + 1
                        If oGlass.Questions.Item("Horizontal Changed " & i + 1).CurrentStringValue = "True" Then
                            'Store PPlus Coordinates as CL coordinates
                            bHeightDifference = True
                        End If
                    Next
            End Select
        End If
        ' If no change flag was set, or the type matched no case, the caller receives Nothing for
        ' the horizontal axis.
        If Not bHeightDifference Then
            BarYCoords = Nothing
        End If

        If Not (BarYCoords Is Nothing) Then
            'Get horizontal bar coordinates if necessary
            If UBound(BarYCoords) >= 0 Then
                Select Case CustomSpecifyType

                    ' In the baseline types each answer is a centerline offset from the unit start
                    ' (here) or the glass start (next case).
                    Case "CL Coordinates from OS Unit"
                        For i = 0 To UBound(BarYCoords)
                            'Store PPlus Coordinates as CL coordinates
                            BarYCoords(i) = oGlass.Questions.Item("Horizontal Specify " & i + 1).CurrentFloatValue + Me.window.StartY
                        Next
                    Case "CL Coordinates from OS Glass (Baseline)"
                        For i = 0 To UBound(BarYCoords)
                            BarYCoords(i) = oGlass.Questions.Item("Horizontal Specify " & i + 1).CurrentFloatValue + oGlass.StartY
                        Next
                    ' In the continuous types each answer is the gap from the previous bar. With
                    ' StartY 10 and answers 5 and 7, the bars sit at 15 and 22.
                    Case "CL Coordinates from OS Glass (Continuous)"
                        BarYCoords(0) = oGlass.StartY + oGlass.Questions.Item("Horizontal Specify 1").CurrentFloatValue
                        For i = 1 To UBound(BarYCoords)
                            BarYCoords(i) = BarYCoords(i - 1) + oGlass.Questions.Item("Horizontal Specify " & i + 1).CurrentFloatValue
                        Next
                    Case "CL Coordinates from OS Unit (Continuous)"
                        BarYCoords(0) = Me.window.StartY + oGlass.Questions.Item("Horizontal Specify 1").CurrentFloatValue
                        For i = 1 To UBound(BarYCoords)
                            BarYCoords(i) = BarYCoords(i - 1) + oGlass.Questions.Item("Horizontal Specify " & i + 1).CurrentFloatValue
                        Next




                    ' Daylight answers are clear spans between bar edges. Each center is the
                    ' previous center plus half the previous bar, plus the span, plus half this
                    ' bar. With DO_YOffset 2, spans 10 and 8 and bars 1 thick, the centers are
                    ' 12.5 and 21.5.
                    Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                        'Get horizontal bar thicknesses so we can calculate the segment locations properly
                        BarThicknesses = PopulateBarThicknesses(oGlass, joinery, "Horizontal", UBound(BarYCoords), BarThickness, 0)

                        If InStr(CustomSpecifydirection, "Bottom to Top") > 0 Then
                            y = 1
                            'start from the bottom
                            BarYCoords(0) = DO_YOffset + oGlass.Questions.Item("Horizontal Specify " & y).CurrentFloatValue + BarThicknesses(0) / 2
                            For i = 1 To UBound(BarYCoords)
                                y += 1
                                BarYCoords(i) = BarYCoords(i - 1) + BarThicknesses(i - 1) / 2 + oGlass.Questions.Item("Horizontal Specify " & y).CurrentFloatValue + BarThicknesses(i) / 2
                            Next
                        Else
                            ' Going top to bottom, answers are read in reverse. With two bars, k
                            ' starts at 3, so "Horizontal Specify 3" places the first bar and then
                            ' 2 places the next.
                            Dim k As Integer = UBound(BarYCoords) + 2
                            'start from the top
                            BarYCoords(0) = DO_YOffset + oGlass.Questions.Item("Horizontal Specify " & k).CurrentFloatValue + BarThicknesses(0) / 2
                            For i = 1 To UBound(BarYCoords)
                                k = k - 1
                                BarYCoords(i) = BarYCoords(i - 1) + BarThicknesses(i - 1) / 2 + oGlass.Questions.Item("Horizontal Specify " & k).CurrentFloatValue + BarThicknesses(i) / 2
                            Next
                        End If
                    ' Hub and outside answers are widths centered on the glass. Each pair places
                    ' bar i-1 and its mirror UBound-(i-1) at the glass center plus or minus half
                    ' of (answer minus mullionWidth). This needs at least two bars.
                    Case "Hub(s) Width", "Outside to Outside"
                        If UBound(BarYCoords) >= 1 Then
                            Dim mullionWidth As Single = 0.0
                            Dim iBaseCounter As Integer
                            If CustomSpecifyType = "Outside to Outside" Then
                                mullionWidth = BarThickness
                            End If

                            ' iBaseCounter is the number of mirrored pairs. With NumHigh 4 there
                            ' are 3 bars: (4-1) is odd, giving (4-2)/2 = 1 pair and leaving the
                            ' middle bar. NumHigh 5 gives 4 bars and 2 pairs, and the halving is
                            ' exact in both branches.
                            If (NumHigh - 1) Mod 2 = 1 Then
                                iBaseCounter = NumHigh - 2
                                iBaseCounter = iBaseCounter / 2
                            Else
                                iBaseCounter = NumHigh - 1
                                iBaseCounter = iBaseCounter / 2
                            End If

                            BarThicknesses = PopulateBarThicknesses(oGlass, joinery, "Horizontal", UBound(BarYCoords), BarThickness, 0)

                            For i = 1 To iBaseCounter

                                If CustomSpecifyType = "Outside to Outside" Then
                                    ' For outside-to-outside, half of each paired bar's own
                                    ' thickness is subtracted, so the answer measures across the
                                    ' outer bar edges rather than the centerlines.
                                    mullionWidth = BarThicknesses(i - 1) / 2 + BarThicknesses(UBound(BarThicknesses) - (i - 1)) / 2
                                End If

                                ' Values are first kept relative to the window start. Slots no
                                ' pair writes keep their zero from ReDim, so the next loop can
                                ' find them.
                                BarYCoords(i - 1) = oGlass.StartY + oGlass.Height / 2 - (oGlass.Questions.Item("Horizontal Specify " & i).CurrentFloatValue - mullionWidth) / 2

                                BarYCoords(i - 1) = BarYCoords(i - 1) - window.StartY

                                BarYCoords(UBound(BarYCoords) - (i - 1)) = oGlass.StartY + oGlass.Height / 2 + (oGlass.Questions.Item("Horizontal Specify " & i).CurrentFloatValue - mullionWidth) / 2

                                BarYCoords(UBound(BarYCoords) - (i - 1)) = BarYCoords(UBound(BarYCoords) - (i - 1)) - window.StartY
                            Next

                            'Clear out all of the zero values for the other dimension
                            For i = 1 To UBound(BarYCoords)
                                ' For an odd bar count the unpaired middle slot is still zero
                                ' here, so it is placed at the glass center. Index 0 is always
                                ' written by the first pair, so the loop starts at 1.
                                If BarYCoords(i) <= 0 Then
                                    BarYCoords(i) = oGlass.StartY + oGlass.Height / 2 - window.StartY
                                End If
                            Next

                            'Make the coordinates with respect to the OS of the unit
                            For i = 0 To UBound(BarYCoords)
                                ' Adding the window start back turns every value into an absolute
                                ' coordinate.
                                BarYCoords(i) = BarYCoords(i) + window.StartY
                            Next

                        End If
                End Select
                ' For top-to-bottom, positive coordinates are mirrored across the unit height when
                ' the type names "OS Unit", or across the glass height when it names "Glass".
                ' Daylight and hub types contain neither phrase and are left as computed.
                If InStr(CustomSpecifydirection, "Top to Bottom") > 0 Then
                    For i = 0 To UBound(BarYCoords)
                        'Only switch the ones that make sense (?)
                        If BarYCoords(i) > 0 Then
                            If InStr(CustomSpecifyType, "OS Unit") > 0 Then
                                ' With window StartY 0 and Height 50, a value of 12 becomes 50 -
                                ' 12 = 38.
                                BarYCoords(i) = Me.window.StartY + Me.window.Height - (BarYCoords(i) - Me.window.StartY)
                            ElseIf InStr(CustomSpecifyType, "Glass") > 0 Then
                                BarYCoords(i) = oGlass.StartY + oGlass.Height - (BarYCoords(i) - oGlass.StartY)
                            End If
                        End If
                    Next
                End If
            End If
        End If

        'Set XCoords for vertical bars across the window
        Dim bWidthDifference = False
        ' The vertical axis uses the same change-flag rule, but the hub and outside types check
        ' only indices up to the bar count, without the extra question.
        If Not IsNothing(BarXCoords) Then
            Select Case oGlass.Questions.Item("Custom Specify Type").CurrentStringValue
                Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
                    For i = 0 To UBound(BarXCoords)
                        If oGlass.Questions.Item("Vertical Changed " & i + 1).CurrentStringValue = "True" Then
                            'Store PPlus coordinates as the CL Coordinates
                            bWidthDifference = True
                        End If
                    Next
                Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)", "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                    For i = 0 To UBound(BarXCoords) + 1
                        If oGlass.Questions.Item("Vertical Changed " & i + 1).CurrentStringValue = "True" Then
                            'Store PPlus coordinates as the CL Coordinates
                            bWidthDifference = True
                        End If
                    Next
                Case "Hub(s) Width", "Outside to Outside"
                    For i = 0 To UBound(BarXCoords)
                        If oGlass.Questions.Item("Vertical Changed " & i + 1).CurrentStringValue = "True" Then
                            'Store PPlus coordinates as the CL Coordinates
                            bWidthDifference = True
                        End If
                    Next
            End Select
        End If

        ' Without a vertical change flag, the caller receives Nothing for the vertical axis.
        If Not bWidthDifference Then
            BarXCoords = Nothing
        Else
            'Get Vertical Specify Coordinates
            If Not (BarXCoords Is Nothing) Then
                'We only want to populate the barXCoord stuff if the array has something specified, if it is -1 then we don't want to 
                If UBound(BarXCoords) >= 0 Then
                    Select Case oGlass.Questions.Item("Custom Specify Type").CurrentStringValue
                        Case "CL Coordinates from OS Unit"
                            ' NumWide - 2 equals the array's upper bound, so each bar gets exactly
                            ' one answer added to the unit start.
                            For i = 0 To NumWide - 2
                                'Store PPlus Coordinates as CL coordinates
                                BarXCoords(i) = oGlass.Questions.Item("Vertical Specify " & i + 1).CurrentFloatValue + Me.window.StartX
                            Next
                        Case "CL Coordinates from OS Glass (Baseline)"
                            For i = 0 To NumWide - 2
                                'Store PPlus Coordinates as CL coordinates
                                BarXCoords(i) = (oGlass.Questions.Item("Vertical Specify " & i + 1).CurrentFloatValue + oGlass.StartX)
                            Next
                        Case "CL Coordinates from OS Glass (Continuous)"
                            ' Continuous vertical gaps build left to right from the glass or unit
                            ' start; with StartX 4 and answers 6 and 6, the bars sit at 10 and 16.
                            BarXCoords(0) = oGlass.StartX + oGlass.Questions.Item("Vertical Specify 1").CurrentFloatValue
                            For i = 1 To UBound(BarXCoords)
                                BarXCoords(i) = BarXCoords(i - 1) + oGlass.Questions.Item("Vertical Specify " & i + 1).CurrentFloatValue
                            Next
                        Case "CL Coordinates from OS Unit (Continuous)"
                            BarXCoords(0) = Me.window.StartX + oGlass.Questions.Item("Vertical Specify 1").CurrentFloatValue
                            For i = 1 To UBound(BarXCoords)
                                BarXCoords(i) = BarXCoords(i - 1) + oGlass.Questions.Item("Vertical Specify " & i + 1).CurrentFloatValue
                            Next
                        ' Vertical daylight spans always run left to right from DO_XOffset with no
                        ' reversed order, using the same half-bar spacing as the horizontal case.
                        Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                            'Get vertical bar thicknesses.
                            BarThicknesses = PopulateBarThicknesses(oGlass, joinery, "Vertical", UBound(BarXCoords), BarThickness, 0)
                            BarXCoords(0) = DO_XOffset + oGlass.Questions.Item("Vertical Specify 1").CurrentFloatValue + BarThicknesses(0) / 2
                            For i = 1 To UBound(BarXCoords)
                                BarXCoords(i) = BarXCoords(i - 1) + BarThicknesses(i - 1) / 2 + oGlass.Questions.Item("Vertical Specify " & i + 1).CurrentFloatValue + BarThicknesses(i) / 2
                            Next
                        ' Vertical bars are mirrored around the glass center exactly as in the
                        ' horizontal hub case, using pairs from the column count.
                        Case "Hub(s) Width", "Outside to Outside"
                            If UBound(BarXCoords) >= 1 Then
                                Dim mullionWidth As Single = 0.0
                                If CustomSpecifyType = "Outside to Outside" Then
                                    mullionWidth = BarThickness
                                End If
                                Dim iBaseCounter1 As Integer

                                BarThicknesses = PopulateBarThicknesses(oGlass, joinery, "Vertical", UBound(BarXCoords), BarThickness, 0)

                                ' With NumWide 4 there are 3 bars and 1 pair, and the middle bar
                                ' is filled by the zero check below; with NumWide 5 there are 4
                                ' bars and 2 pairs.
                                If (NumWide - 1) Mod 2 = 1 Then
                                    iBaseCounter1 = NumWide - 2
                                    iBaseCounter1 = iBaseCounter1 / 2
                                Else
                                    iBaseCounter1 = NumWide - 1
                                    iBaseCounter1 = iBaseCounter1 / 2
                                End If

                                For i = 1 To iBaseCounter1
                                    If CustomSpecifyType = "Outside to Outside" Then
                                        mullionWidth = BarThicknesses(i - 1) / 2 + BarThicknesses(UBound(BarThicknesses) - (i - 1)) / 2
                                    End If
                                    BarXCoords(i - 1) = (oGlass.StartX + oGlass.Width / 2) - (((oGlass.Questions.Item("Vertical Specify " & i).CurrentFloatValue) - mullionWidth) / 2)
                                    BarXCoords(i - 1) = BarXCoords(i - 1) - Me.window.StartX
                                    BarXCoords(UBound(BarXCoords) - (i - 1)) = (oGlass.StartX + oGlass.Width / 2) + (((oGlass.Questions.Item("Vertical Specify " & i).CurrentFloatValue) - mullionWidth) / 2)
                                    BarXCoords(UBound(BarXCoords) - (i - 1)) = BarXCoords(UBound(BarXCoords) - (i - 1)) - Me.window.StartX
                                Next

                                'Clear out all of the zero values for the other dimension
                                For i = 1 To UBound(BarXCoords)
                                    ' An unpaired middle slot still at zero is moved to the glass
                                    ' center, relative to the window start until the next loop.
                                    If BarXCoords(i) <= 0 Then
                                        BarXCoords(i) = oGlass.StartX + oGlass.Width / 2 - Me.window.StartX
                                    End If
                                Next

                                'Make the coordinates with respect to the OS of the unit
                                For i = 0 To UBound(BarXCoords)
                                    BarXCoords(i) = BarXCoords(i) + Me.window.StartX
                                Next
                            End If
                    End Select
                End If
            End If
        End If

        ' Restoring the saved start point and offsets happens only when they were changed. Other
        ' methods that later read this joinery then see its original settings.
        If useTrueDlo Then
            joinery.DivisionStartPoint = old_DivisionStartPoint
            joinery.LightSpeed_HeadOffset = lsOldHO
            joinery.LightSpeed_LeftOffset = lsOldLO
            joinery.LightSpeed_SillOffset = lsOldSO
            joinery.LightSpeed_RightOffset = lsOldRO
        End If

    End Sub
#End Region

End Class
