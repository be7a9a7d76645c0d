' Computes window-relative centerline positions for the user-specified vertical bars, lower
' horizontal bars and upper horizontal bars of a sunburst grille, using the glass's custom-specify
' questions. It sizes each ByRef output array from the lite counts and the number of radius bars.
' It then sets to Nothing any array whose "Changed" questions show no user change. Surviving
' arrays are filled from the "Specify" answers according to the chosen specify type (absolute from
' unit or glass, continuous running sums, daylight-opening gaps, or symmetric hub widths) and the
' top-to-bottom or bottom-to-top direction. The joinery settings may be switched to a plain
' daylight-opening basis before the opening is measured, and they are put back before the method
' returns. Every array still present at the end is sorted ascending.
Partial Public MustInherit Class SunburstBasePattern : Inherits PatternLibrary 

    ' This routine sets the coordinates for the vertical and horizontal split bars.

    Overridable Sub GetSpecifyCoordinates (ByVal oGlass As Glass, ByRef BarXCoords As Single(), ByRef BarYCoords As Single(), ByRef BarUpperYCoords As Single())

        Dim fltDOWidth As Single, fltDOHeight As Single, fltDOLeft As Single, fltDOTop As Single
        Dim intNumWide As Integer, intNumHigh As Integer, intNumWideCS As Integer, intNumHighCS As Integer
        Dim JoineryWindowType As ParadigmPlus.WindowTypes
        Dim k As Integer
        Dim fltBarThickness As Single
        Dim strDirection As String, boolVertical As Boolean
        Dim intNumberVertical As Integer
        Dim strSpecifyType As String
        Dim q As ParadigmPlus.Question

        Dim fltSizeOffset As Single
        Dim intNumberSplitVerts As Integer
        Dim boolHorzChanged As Boolean
        Dim boolUpperHorzChanged As Boolean
        Dim intHorzChangedIndex As Integer
        Dim intStartHorzChangeIndex As Integer
        Dim fltNumBarsAcross1 As Integer, fltNumBarsAcross2 As Integer
        Dim fltNewOffset As Single

        ' Call GetJoineryTypeForPatternSunburst to get an instance of the joinery class for this pattern.

        Dim oJoineryInfo As JoineryInfoSunburst = GetJoineryTypeForPatternSunburst (oGlass)
        ' JoineryWindowType is only assigned through this call, and it drives every shape test
        ' below; window.WindowType is read separately, only for the full-arch perimeter case.
        Call GetGlassShape (oGlass, JoineryWindowType)

        Dim RestoreJoiner As Boolean
        Dim DivisionStartPoint_orig As DivisionStartPointEnum
        Dim LightSpeed_HeadOffset_orig As Single
        Dim LightSpeed_LeftOffset_orig As Single
        Dim LightSpeed_SillOffset_orig As Single
        Dim LightSpeed_RightOffset_orig As Single

        ' The five joinery settings are saved before they may be overwritten, so the block at the
        ' end can put them back when RestoreJoiner is set.
        DivisionStartPoint_orig = oJoineryInfo.DivisionStartPoint
        LightSpeed_HeadOffset_orig = oJoineryInfo.LightSpeed_HeadOffset
        LightSpeed_LeftOffset_orig = oJoineryInfo.LightSpeed_LeftOffset
        LightSpeed_SillOffset_orig = oJoineryInfo.LightSpeed_SillOffset
        LightSpeed_RightOffset_orig = oJoineryInfo.LightSpeed_RightOffset

        RestoreJoiner = False
        ' When this test passes, division starts from the DLO top-left corner and all four
        ' LightSpeed offsets are zero, so the GetDOWidth and GetDOHeight calls below, which take
        ' oJoineryInfo, measure with no offsets.
        If ShouldCustomSpecifyDLOTypesUseTrueDLO(oGlass, oJoineryInfo) Then
            oJoineryInfo.DivisionStartPoint = DivisionStartPointEnum.Start_from_DLO_TopLeft_Corner
            oJoineryInfo.LightSpeed_HeadOffset = 0
            oJoineryInfo.LightSpeed_LeftOffset = 0
            oJoineryInfo.LightSpeed_SillOffset = 0
            oJoineryInfo.LightSpeed_RightOffset = 0
            RestoreJoiner = True
        End If

        ' Get the daylight opening width and height and coordinates of top left corner of daylight opening.

        Call GetDOWidth (oGlass, window, fltDOLeft, fltDOWidth, oJoineryInfo)
        ' fltDOLeft and fltDOTop become the reference edges for the Daylight Opening specify
        ' types; every output value is finally made relative to window.StartX or window.StartY.
        Call GetDOHeight (oGlass, window, fltDOTop, fltDOHeight, oJoineryInfo)

        ' -1 means no radius bars. Only Quarter_Circle and Segmental glass with a lower rectangle
        ' pattern other than "No" replace it, with the radius bar count plus one.
        intNumberVertical = -1

        ' Lite counts, not bar counts: n lites across are split by n - 1 bars, which is why the
        ' arrays below are sized from the count minus one or two.
        GetNumberLitesWideHigh(oGlass, intNumWide, intNumHigh, oJoineryInfo)
        Me.GetNumberCSQuestionsVisibleWideHigh(oGlass, intNumWideCS, intNumHighCS, oJoineryInfo)

        ' A full-arch window with a perimeter rectangle option and a lower rectangle pattern gets
        ' two extra lites across, so two more vertical bar slots.
        If window.WindowType = ParadigmPlus.WindowTypes.Full_Arch Then
            If Not oGlass.Questions("Additional Rectangle Options") Is Nothing Then
                If (oGlass.Questions("Additional Rectangle Options").Visible AndAlso InStr(oGlass.Questions("Additional Rectangle Options").CurrentStringValue, "Perim") > 0) _
                   AndAlso oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                    intNumWide += 2
                    intNumWideCS += 2
                End If
            End If
        End If


        q = oGlass.Questions("Lower Rectangle Pattern")
        If (Not q Is Nothing AndAlso Not q.CurrentAnswer Is Nothing) Then

            Select Case q.CurrentAnswer.BackendName
                Case "No"

                Case Else

                    Select Case JoineryWindowType

                        Case ParadigmPlus.WindowTypes.Quarter_Circle, ParadigmPlus.WindowTypes.Segmental, ParadigmPlus.WindowTypes.Triangle, ParadigmPlus.WindowTypes.Triangle_2_Sides_Radius, ParadigmPlus.WindowTypes.Triangle_All_Sides_Radius, ParadigmPlus.WindowTypes.True_Sector, ParadigmPlus.WindowTypes.Radius_4
                            Select Case JoineryWindowType
                                Case ParadigmPlus.WindowTypes.Quarter_Circle, ParadigmPlus.WindowTypes.Segmental
                                    ' Example: 2 radius bars give intNumberVertical 3.
                                    intNumberVertical = CInt(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue) + 1
                            End Select
                    End Select
            End Select
        End If

        ' The radius-bar rows are taken out of the height count, so intNumHigh now counts only the
        ' lower section. Example: 6 lites high with 2 radius bars gives intNumberVertical 3 and
        ' intNumHigh 3.
        If intNumberVertical > 0 Then
            intNumHigh -= intNumberVertical
        End If

        ' ReDim leaves every slot at zero. With fewer than two lites wide, no ReDim happens and
        ' BarXCoords keeps whatever the caller passed in.
        If intNumWide - 2 >= 0 Then ReDim BarXCoords(intNumWide - 2)
        ' With a lower rectangle on a shape other than Quarter_Circle, there is one horizontal
        ' slot per lower lite, not one fewer. Example: intNumHigh 3 gives 3 slots here, or 2 in
        ' the Else branch.
        If (oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes") _
        And (JoineryWindowType <> ParadigmPlus.WindowTypes.Quarter_Circle) _
        Then
            If intNumHigh - 1 >= 0 Then ReDim BarYCoords(intNumHigh - 1)
        Else
            If intNumHigh - 2 >= 0 Then ReDim BarYCoords(intNumHigh - 2)
        End If

        ' Upper bars get one slot fewer than intNumberVertical, so 3 radius bars give
        ' intNumberVertical 4 and indices 0 to 2. Below 2, every shape is reset to 0, so no -1
        ' enters the top-to-bottom question indices below.
        If (intNumberVertical >= 2) Then
            ReDim BarUpperYCoords(intNumberVertical - 2)
        Else
            intNumberVertical = 0
        End If
        ' Bar thickness is read once here and used by the Daylight Opening and Outside to Outside
        ' conversions, to move between bar edges and bar centerlines.
        fltBarThickness = Me.Grilleapp.BarThickness

        ' Only for sunburst pattern, because this pattern might have custom specified cross bars,we need to do some special processing here.

        'Bottom to Top Or Top to Bottom
        strSpecifyType = oGlass.Questions("Custom Specify Type").CurrentStringValue
        ' Only a direction containing "Bottom to Top" is treated as bottom-up; any other value
        ' takes the top-to-bottom branches below.
        strDirection = GetSpecifyDirection(oGlass)

        ' boolVertical records whether any "Vertical Changed n" answer contains "True"; without
        ' one, the vertical array is dropped.
        boolVertical = False
        If Not BarXCoords Is Nothing Then
            Select Case strSpecifyType
                ' Absolute specify types have one question per bar, so flags 1 through the bar
                ' count are checked.
                Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
                    For k = 0 To UBound(BarXCoords)
                        If InStr(oGlass.Questions("Vertical Changed " & k + 1).CurrentStringValue, "True") > 0 Then boolVertical = True
                    Next
                ' Continuous and daylight types describe spans between bars, one more than there
                ' are bars. The loop therefore also checks flag UBound + 2, so a change to the
                ' last span alone still counts.
                Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)", "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                    For k = 0 To UBound(BarXCoords) + 1
                        If InStr(oGlass.Questions("Vertical Changed " & k + 1).CurrentStringValue, "True") > 0 Then boolVertical = True
                    Next
                Case "Hub(s) Width", "Outside to Outside"
                    For k = 0 To UBound(BarXCoords)
                        If InStr(oGlass.Questions("Vertical Changed " & k + 1).CurrentStringValue, "True") > 0 Then boolVertical = True
                    Next
            End Select

            ' Setting BarXCoords to Nothing is how this method reports that the verticals have no
            ' user-specified positions.
            If boolVertical = False Then
                BarXCoords = Nothing
            Else
                Select Case strSpecifyType
                    Case "CL Coordinates from OS Unit"
                        ' In this case change the coordinate system to window coordinate system from Unit Coordinates
                        For k = 0 To UBound(BarXCoords)
                            ' Adding and then subtracting window.StartX leaves the answer as it
                            ' is, because unit coordinates already equal window coordinates.
                            BarXCoords(k) = oGlass.Questions("Vertical Specify " & k + 1).CurrentFloatValue + window.StartX
                            BarXCoords(k) -= window.StartX
                        Next
                    Case "CL Coordinates from OS Glass (Baseline)"
                        ' In this case change the coordinate system to window coordinate system from Glass Coordinates
                        For k = 0 To UBound(BarXCoords)
                            ' The answer is shifted by the gap between the glass and window left
                            ' edges. Example: glass.StartX 2, window.StartX 0 and an answer of 10
                            ' give 12.
                            BarXCoords(k) = oGlass.Questions("Vertical Specify " & k + 1).CurrentFloatValue + oGlass.StartX
                            BarXCoords(k) -= window.StartX
                        Next

                    Case "CL Coordinates from OS Glass (Continuous)"
                        ' In this case change the coordinate system to window coordinate system from Glass Coordinates
                        If UBound(BarXCoords) >= 0 Then
                            ' Each answer is the span from the previous bar, so positions are
                            ' running sums from the glass left edge. Example: answers 10 and 8
                            ' with the glass 2 right of the window give 12 and 20.
                            BarXCoords(0) = oGlass.StartX + oGlass.Questions("Vertical Specify " & 1).CurrentFloatValue
                            BarXCoords(0) -= window.StartX
                            For k = 1 To UBound(BarXCoords)
                                BarXCoords(k) = BarXCoords(k - 1) + oGlass.Questions("Vertical Specify " & k + 1).CurrentFloatValue
                            Next
                        End If
                    Case "CL Coordinates from OS Unit (Continuous)"
                        ' In this case change the coordinate system to window coordinate system from Unit Coordinates
                        If UBound(BarXCoords) >= 0 Then
                            ' Same running sum as the glass case, but measured from the window
                            ' left edge, so the first bar is just its answer.
                            BarXCoords(0) = window.StartX + oGlass.Questions("Vertical Specify " & 1).CurrentFloatValue
                            BarXCoords(0) -= window.StartX
                            For k = 1 To UBound(BarXCoords)
                                BarXCoords(k) = BarXCoords(k - 1) + oGlass.Questions("Vertical Specify " & k + 1).CurrentFloatValue
                            Next
                        End If
                    Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                        ' Daylight opening is measured to the edge of glass.
                        ' In this case change the coordinate system to window coordinate system from DO + specify value
                        If UBound(BarXCoords) >= 0 Then
                            ' Daylight answers are clear gaps measured to bar edges, so half a bar
                            ' is added to reach the centerline. Example: fltDOLeft 10,
                            ' window.StartX 0, thickness 1 and an answer of 5 give 15.5.
                            BarXCoords(0) = fltDOLeft + oGlass.Questions("Vertical Specify " & 1).CurrentFloatValue + fltBarThickness / 2
                            BarXCoords(0) -= window.StartX
                            For k = 1 To UBound(BarXCoords)
                                ' Between two bars the clear gap gains a half bar on each side, so
                                ' centers sit one full thickness plus the answer apart. Continuing
                                ' the example, a second answer of 5 gives 21.5.
                                BarXCoords(k) = BarXCoords(k - 1) + fltBarThickness / 2 + oGlass.Questions("Vertical Specify " & k + 1).CurrentFloatValue + fltBarThickness / 2
                            Next
                        End If
                    Case "Hub(s) Width", "Outside to Outside"
                        ' Hub widths place bars in mirrored pairs about the center, so at least
                        ' two slots are needed before any are filled.
                        If UBound(BarXCoords) >= 1 Then
                            ' This is a Diamond.
                            fltSizeOffset = 0
                            ' An outside-to-outside answer spans from outer bar edge to outer bar
                            ' edge, so one thickness is removed to get the center-to-center width.
                            ' Example: answer 10 and thickness 1 give 9.
                            If strSpecifyType = "Outside to Outside" Then fltSizeOffset = fltBarThickness

                            ' Grilles are measure from center of bar to center of bar.
                            ' If width is 1 the center of middle bar is at fltDOLeft+DOWidth/2-BarThickness/2
                            ' In this case change the coordinate system to window coordinate system from specify value and window left.
                            Select Case JoineryWindowType
                                ' For these round and elliptical shapes, each radius bar k sets
                                ' one symmetric pair: slot k - 1 from the left and slot UBound -
                                ' (k - 1) from the right.
                                Case WindowTypes.Ellipse_Arch, WindowTypes.Round, WindowTypes.True_Round, WindowTypes.True_Sector, WindowTypes.True_Segmental, _
                                     WindowTypes.True_Quarter_Circle, WindowTypes.Ellipse, WindowTypes.Sector
                                    ' Vertical and horzontal symmtrical Beams and Posts
                                    ' There can only be 1 or more bars but always on the center point 
                                    ' so always subtract 1 from number of bars

                                    For k = 1 To CInt(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue)
                                        ' Example: window.Width 40 with a centerline width of 9
                                        ' puts the pair at 20 - 4.5 = 15.5 and 20 + 4.5 = 24.5,
                                        ' both relative to the window left.
                                        BarXCoords(k - 1) = window.StartX + (window.Width / 2) - (oGlass.Questions("Vertical Specify " & k).CurrentFloatValue - fltSizeOffset) / 2
                                        BarXCoords(k - 1) -= window.StartX
                                        BarXCoords(UBound(BarXCoords) - (k - 1)) = window.StartX + (window.Width / 2) + (oGlass.Questions("Vertical Specify " & k).CurrentFloatValue - fltSizeOffset) / 2
                                        BarXCoords(UBound(BarXCoords) - (k - 1)) -= window.StartX
                                    Next
                                Case WindowTypes.Round_Diamond

                                    ' The argument order is swapped here, so fltNumBarsAcross2
                                    ' receives the lites-wide count and fltNumBarsAcross1 the
                                    ' lites-high count.
                                    GetNumberLitesWideHigh(oGlass, fltNumBarsAcross2, fltNumBarsAcross1, oJoineryInfo)

                                    Select Case JoineryWindowType
                                        Case ParadigmPlus.WindowTypes.Diamond, ParadigmPlus.WindowTypes.Diamond_Opaque, ParadigmPlus.WindowTypes.Quatrafoil_Diamond, ParadigmPlus.WindowTypes.Round_Diamond, ParadigmPlus.WindowTypes.Trilobe_Diamond, ParadigmPlus.WindowTypes.Quatrafoil, ParadigmPlus.WindowTypes.Trilobe, ParadigmPlus.WindowTypes.Six_Point_Star, ParadigmPlus.WindowTypes.Six_Point_Star_Trilobe
                                            ' With the outer case fixed to Round_Diamond, the
                                            ' first branch applies. An even lite count N gives (N
                                            ' - 2) / 2 pairs and an odd one (N - 1) / 2. Example:
                                            ' both 5 and 6 give 2.
                                            If (fltNumBarsAcross2 - 1) Mod 2 = 1 Then
                                                intNumberSplitVerts = CInt((fltNumBarsAcross2 - 2) / 2)
                                            Else
                                                intNumberSplitVerts = CInt((fltNumBarsAcross2 - 1) / 2)
                                            End If

                                        Case ParadigmPlus.WindowTypes.Gothic
                                            intNumberSplitVerts = fltNumBarsAcross2 - 1
                                    End Select

                                    ' Vertical and horzontal symmtrical Beams and Posts
                                    ' There can only be 1 or more bars but always on the center point 
                                    ' so always subtract 1 from number of bars

                                    For k = 1 To intNumberSplitVerts
                                        ' The pairs are filled the same way as for round shapes,
                                        ' but the pair count comes from the lite count rather than
                                        ' from the radius bar answer.
                                        BarXCoords(k - 1) = window.StartX + (window.Width / 2) - (oGlass.Questions("Vertical Specify " & k).CurrentFloatValue - fltSizeOffset) / 2
                                        BarXCoords(k - 1) -= window.StartX
                                        BarXCoords(UBound(BarXCoords) - (k - 1)) = window.StartX + (window.Width / 2) + (oGlass.Questions("Vertical Specify " & k).CurrentFloatValue - fltSizeOffset) / 2
                                        BarXCoords(UBound(BarXCoords) - (k - 1)) -= window.StartX
                                    Next
                                    ' Slots no pair reached still hold the zero from ReDim and are
                                    ' moved to the center. Example: 6 lites wide gives 5 slots; 2
                                    ' pairs fill 0, 1, 3 and 4, so slot 2 becomes window.Width /
                                    ' 2. Slot 0 is not checked.
                                    For k = 1 To UBound(BarXCoords)
                                        If BarXCoords(k) <= 0 Then BarXCoords(k) = window.Width / 2
                                    Next

                                Case Else

                            End Select
                        End If

                End Select
            End If
        End If


        ' With hub-style verticals and a visible lower rectangle specify question, the horizontals
        ' use that answer as their specify type instead. The vertical conversion above is already
        ' finished.
        If Not IsNothing(oGlass.Questions("Lower Rectangle Specify Type")) Then
            If oGlass.Questions("Lower Rectangle Specify Type").Visible And _
            ((strSpecifyType = "Hub(s) Width") Or (strSpecifyType = "Outside to Outside")) Then
                strSpecifyType = oGlass.Questions("Lower Rectangle Specify Type").CurrentAnswer.StringValue
            End If
        End If

        ' The horizontal questions are numbered across lower and upper bars together. Bottom-up,
        ' lower bar k uses question k + 1; top-down, the numbering is counted back from intNumHigh
        ' + intNumberVertical.
        boolHorzChanged = False
        If Not BarYCoords Is Nothing Then
            Select Case strSpecifyType
                Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
                    For k = 0 To UBound(BarYCoords)
                        If InStr(strDirection, "Bottom to Top") > 0 Then
                            intHorzChangedIndex = k + 1
                        Else
                            ' Example with intNumHigh 3 and intNumberVertical 3: top-down lower
                            ' bars 0 to 2 read questions 5, 4 and 3, while the upper bars take
                            ' questions 1 and 2.
                            intHorzChangedIndex = intNumHigh + intNumberVertical - k - 1
                        End If
                        If oGlass.Questions("Horizontal Changed " & intHorzChangedIndex).CurrentStringValue = "True" Then boolHorzChanged = True
                    Next
                Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)", "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "Hub(s) Width", "Outside to Outside"
                    ' As with the verticals, span-based types check one flag more than there are
                    ' bars. The top-down index drops the "- 1", so it reaches the top question of
                    ' the lower run.
                    For k = 0 To UBound(BarYCoords) + 1
                        If InStr(strDirection, "Bottom to Top") > 0 Then
                            intHorzChangedIndex = k + 1
                        Else
                            intHorzChangedIndex = intNumHigh + intNumberVertical - k
                        End If
                        ' The Nothing check lets an index past the last existing question be
                        ' skipped instead of read.
                        If Not oGlass.Questions("Horizontal Changed " & intHorzChangedIndex) Is Nothing AndAlso oGlass.Questions("Horizontal Changed " & intHorzChangedIndex).CurrentStringValue = "True" Then boolHorzChanged = True
                    Next
            End Select
        End If

        If Not BarUpperYCoords Is Nothing Then
            If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                ' With a lower rectangle, the upper questions follow the lower ones bottom-up.
                ' Example: intNumHigh 3 gives start 2, so the upper bars read questions 4 and 5;
                ' without a lower rectangle they start at 1.
                intStartHorzChangeIndex = intNumHigh - 1
            Else
                intStartHorzChangeIndex = -1
            End If
            boolUpperHorzChanged = False
            For k = 0 To UBound(BarUpperYCoords) + 1
                If InStr(strDirection, "Bottom to Top") > 0 Then
                    intHorzChangedIndex = intStartHorzChangeIndex + k + 2
                Else
                    ' Top-down, the upper bars are the first questions, 1 and 2 in the running
                    ' example.
                    intHorzChangedIndex = k + 1
                End If
                If Not IsNothing(oGlass.Questions("Horizontal Changed " & intHorzChangedIndex)) Then
                    ' The loop stops at the first changed upper flag, since one is enough to keep
                    ' the array.
                    If oGlass.Questions("Horizontal Changed " & intHorzChangedIndex).CurrentStringValue = "True" Then boolUpperHorzChanged = True : Exit For
                End If
            Next
            ' Unlike the other checks, this one alone decides whether BarUpperYCoords survives.
            If Not boolUpperHorzChanged Then BarUpperYCoords = Nothing
        End If

        Select Case JoineryWindowType
            Case ParadigmPlus.WindowTypes.Full_Arch, ParadigmPlus.WindowTypes.Sector, ParadigmPlus.WindowTypes.Quarter_Circle, ParadigmPlus.WindowTypes.True_Quarter_Circle
                ' For these arched shapes the lower array is kept when the upper bars changed,
                ' even if no lower flag did.
                If boolHorzChanged = False And BarUpperYCoords Is Nothing Then BarYCoords = Nothing
            Case Else
                If boolHorzChanged = False Then BarYCoords = Nothing
        End Select

        ' Note. Full arch and sector bars that are used only when DO is the entire DO.
        If Not BarYCoords Is Nothing Then
            Select Case strSpecifyType
                ' Unit answers are already window coordinates, so adding and subtracting
                ' window.StartY leaves them unchanged.
                Case "CL Coordinates from OS Unit"
                    For k = 0 To UBound(BarYCoords)

                        If InStr(strDirection, "Bottom to Top") > 0 Then
                            intHorzChangedIndex = k + 1
                        Else
                            intHorzChangedIndex = intNumHigh + intNumberVertical - k - 1
                        End If
                        ' In this case change the coordinate system to window coordinate system from Unit Coordinates
                        BarYCoords(k) = oGlass.Questions("Horizontal Specify " & intHorzChangedIndex).CurrentFloatValue + window.StartY
                        ' The direction only chooses which question feeds slot k. The value itself
                        ' is not mirrored, so slot order may come out reversed and is fixed by the
                        ' sort at the end.
                        BarYCoords(k) -= window.StartY
                    Next
                Case "CL Coordinates from OS Glass (Baseline)"
                    For k = 0 To UBound(BarYCoords)

                        If InStr(strDirection, "Bottom to Top") > 0 Then
                            intHorzChangedIndex = k + 1
                        Else
                            intHorzChangedIndex = intNumHigh + intNumberVertical - k - 1
                        End If
                        ' In this case change the coordinate system to window coordinate system from Glass Coordinates
                        BarYCoords(k) = oGlass.Questions("Horizontal Specify " & intHorzChangedIndex).CurrentFloatValue + oGlass.StartY
                        ' The answer is shifted by the gap between the glass and window start
                        ' edges, the same as the vertical glass case.
                        BarYCoords(k) -= window.StartY
                    Next
                Case "CL Coordinates from OS Glass (Continuous)"
                    If UBound(BarYCoords) >= 0 Then
                        ' In this case change the coordinate system to window coordinate system from Glass Coordinates
                        If InStr(strDirection, "Bottom to Top") > 0 Then
                            ' Bottom-up, the running sum starts from question 1 added to the glass
                            ' start.
                            BarYCoords(0) = oGlass.StartY + oGlass.Questions("Horizontal Specify " & 1).CurrentFloatValue
                        Else
                            ' Top-down, the first slot is fed by the last question, intNumHigh +
                            ' intNumberVertical, so the sum still grows away from StartY. Example:
                            ' with 3 and 3 it starts at question 6.
                            BarYCoords(0) = oGlass.StartY + oGlass.Questions("Horizontal Specify " & intNumHigh + intNumberVertical).CurrentFloatValue
                        End If

                        BarYCoords(0) -= window.StartY
                        For k = 1 To UBound(BarYCoords)
                            If InStr(strDirection, "Bottom to Top") > 0 Then
                                intHorzChangedIndex = k + 1
                            Else
                                ' Later slots walk the questions downward. In the example, slots 1
                                ' and 2 read questions 5 and 4.
                                intHorzChangedIndex = intNumHigh + intNumberVertical - k
                            End If
                            BarYCoords(k) = BarYCoords(k - 1) + oGlass.Questions("Horizontal Specify " & intHorzChangedIndex).CurrentFloatValue
                        Next
                    End If
                Case "CL Coordinates from OS Unit (Continuous)"
                    If UBound(BarYCoords) >= 0 Then
                        ' In this case change the coordinate system to window coordinate system from Unit Coordinates
                        If InStr(strDirection, "Bottom to Top") > 0 Then
                            ' Same running sum as the glass continuous case, but based at
                            ' window.StartY, so the first slot equals its answer.
                            BarYCoords(0) = window.StartY + oGlass.Questions("Horizontal Specify " & 1).CurrentFloatValue
                        Else
                            BarYCoords(0) = window.StartY + oGlass.Questions("Horizontal Specify " & intNumHigh + intNumberVertical).CurrentFloatValue
                        End If
                        BarYCoords(0) -= window.StartY
                        For k = 1 To UBound(BarYCoords)
                            If InStr(strDirection, "Bottom to Top") > 0 Then
                                intHorzChangedIndex = k + 1
                            Else
                                intHorzChangedIndex = intNumHigh + intNumberVertical - k
                            End If
                            BarYCoords(k) = BarYCoords(k - 1) + oGlass.Questions("Horizontal Specify " & intHorzChangedIndex).CurrentFloatValue
                        Next
                    End If
                Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                    ' Daylight opening is measured to the edge of glass.
                    ' In this case change the coordinate system to window coordinate system from DO + specify value
                    If UBound(BarYCoords) >= 0 Then
                        If InStr(strDirection, "Bottom to Top") > 0 Then
                            ' Half a bar is added so the first centerline sits one clear gap plus
                            ' half a thickness from the opening top edge.
                            BarYCoords(0) = fltDOTop + oGlass.Questions("Horizontal Specify " & 1).CurrentFloatValue + fltBarThickness / 2
                        Else
                            ' Top-down reads the last question first, matching the continuous
                            ' cases.
                            BarYCoords(0) = fltDOTop + oGlass.Questions("Horizontal Specify " & intNumHigh + intNumberVertical).CurrentFloatValue + fltBarThickness / 2
                        End If
                        BarYCoords(0) -= window.StartY
                        For k = 1 To UBound(BarYCoords)
                            If InStr(strDirection, "Bottom to Top") > 0 Then
                                intHorzChangedIndex = k + 1
                            Else
                                intHorzChangedIndex = intNumHigh + intNumberVertical - k
                            End If
                            ' Each step adds the clear gap plus one full thickness between
                            ' centers. Example: fltDOTop 0, thickness 1 and gaps of 4 give 4.5,
                            ' 9.5 and 14.5.
                            BarYCoords(k) = BarYCoords(k - 1) + fltBarThickness / 2 + oGlass.Questions("Horizontal Specify " & intHorzChangedIndex).CurrentFloatValue + fltBarThickness / 2
                        Next
                    End If
                Case "Hub(s) Width", "Outside to Outside"
                    ' This is a Diamond.
                    fltSizeOffset = 0
                    ' The offset is removed the same way as for verticals. The pairs here come
                    ' from the radius bar count and are mirrored about window.Height / 2.
                    If strSpecifyType = "Outside to Outside" Then fltSizeOffset = fltBarThickness

                    ' Grilles are measure from center of bar to center of bar.
                    ' If width is 1 the center of middle bar is at fltDOLeft+DOWidth/2-BarThickness/2
                    ' In this case change the coordinate system to window coordinate system from specify value and window left.
                    ' Vertical and horzontal symmtrical Beams and Posts
                    For k = 1 To CInt(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue)
                        ' Example: window.Height 30 and a centerline width of 9 give 10.5 and
                        ' 19.5.
                        BarYCoords(k - 1) = window.StartY + (window.Height / 2) - (oGlass.Questions("Horizontal Specify " & k).CurrentFloatValue - fltSizeOffset) / 2
                        BarYCoords(k - 1) -= window.StartY
                        BarYCoords(UBound(BarYCoords) - (k - 1)) = window.StartY + (window.Height / 2) + (oGlass.Questions("Horizontal Specify " & k).CurrentFloatValue - fltSizeOffset) / 2
                        BarYCoords(UBound(BarYCoords) - (k - 1)) -= window.StartY
                    Next
            End Select
        End If

        If Not BarUpperYCoords Is Nothing Then
            If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                ' The same start index as in the upper check earlier, recomputed for the
                ' conversion.
                intStartHorzChangeIndex = intNumHigh - 1
            Else
                intStartHorzChangeIndex = -1
            End If
            If Not BarUpperYCoords Is Nothing Then
                Select Case strSpecifyType
                    Case "CL Coordinates from OS Unit"
                        ' In this case change the coordinate system to window coordinate system from Unit Coordinates
                        For k = 0 To UBound(BarUpperYCoords)
                            If InStr(strDirection, "Bottom to Top") > 0 Then
                                intHorzChangedIndex = intStartHorzChangeIndex + 2 + k
                                ' Bottom-up unit answers are used as is, continuing after the
                                ' lower questions.
                                BarUpperYCoords(k) = oGlass.Questions("Horizontal Specify " & intHorzChangedIndex).CurrentFloatValue
                            Else
                                intHorzChangedIndex = k + 1
                                ' Top-down answers are taken from the top, so they are subtracted
                                ' from window.Height. Example: Height 60 and an answer of 12 give
                                ' 48.
                                BarUpperYCoords(k) = window.Height - oGlass.Questions("Horizontal Specify " & intHorzChangedIndex).CurrentFloatValue
                            End If
                        Next
                    Case "CL Coordinates from OS Glass (Baseline)"
                        For k = 0 To UBound(BarUpperYCoords)
                            If InStr(strDirection, "Bottom to Top") > 0 Then
                                intHorzChangedIndex = intStartHorzChangeIndex + 2 + k
                                BarUpperYCoords(k) = (oGlass.StartY - window.StartY) + oGlass.Questions("Horizontal Specify " & intHorzChangedIndex).CurrentFloatValue
                            Else
                                intHorzChangedIndex = k + 1
                                ' The top-down glass answer is measured down from the glass top
                                ' edge, expressed relative to window.StartY.
                                BarUpperYCoords(k) = (oGlass.StartY + oGlass.Height - window.StartY) - oGlass.Questions("Horizontal Specify " & intHorzChangedIndex).CurrentFloatValue
                            End If
                        Next
                    Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                        ' First calculate the place for all the horizontal bars of the lower window, then add up the specified value and get the first upper bar
                        ' space and base reference point
                        ' In this case change the coordinate system to window coordinate system from Unit Coordinates
                        If InStr(strSpecifyType, "Glass") > 0 Then fltNewOffset = oGlass.StartY - window.StartY Else fltNewOffset = 0

                        ' Continuous upper bars start where the lower run ends, so the lower spans
                        ' are summed first. Bottom-up in the running example this adds questions 1
                        ' to 3; top-down it adds 6, 5 and 4. Without a lower rectangle, the start
                        ' index -1 skips the loop.
                        For k = 0 To intStartHorzChangeIndex
                            If InStr(strDirection, "Bottom to Top") > 0 Then
                                intHorzChangedIndex = k + 1
                            Else
                                intHorzChangedIndex = intNumHigh + intNumberVertical - k
                            End If
                            fltNewOffset += oGlass.Questions("Horizontal Specify " & intHorzChangedIndex).CurrentFloatValue
                        Next

                        If InStr(strDirection, "Bottom to Top") > 0 Then
                            ' Bottom-up, the first upper slot adds the next question after the
                            ' lower run, question 4 in the example.
                            BarUpperYCoords(0) = fltNewOffset + oGlass.Questions("Horizontal Specify " & (intStartHorzChangeIndex + 2)).CurrentFloatValue
                        Else
                            ' Top-down, the first upper slot adds question intNumberVertical,
                            ' question 3 in the example, and then walks down to 2.
                            BarUpperYCoords(0) = fltNewOffset + oGlass.Questions("Horizontal Specify " & intNumberVertical).CurrentFloatValue
                        End If
                        For k = 1 To UBound(BarUpperYCoords)
                            If InStr(strDirection, "Bottom to Top") > 0 Then
                                ' The example uses questions 1 to 6 for 5 bars, so the span beyond
                                ' the last bar is not read.
                                intHorzChangedIndex = intStartHorzChangeIndex + k + 2
                            Else
                                intHorzChangedIndex = intNumberVertical - k
                            End If
                            BarUpperYCoords(k) = BarUpperYCoords(k - 1) + oGlass.Questions("Horizontal Specify " & intHorzChangedIndex).CurrentFloatValue
                        Next

                    Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                        ' Daylight opening is measured to the edge of glass.
                        ' In this case change the coordinate system to window coordinate system from DO + specify value
                        ' First calculate the place for all the horizontal bars of the lower window, then add up the specified value and get the first upper bar
                        ' space and base reference point
                        fltNewOffset = fltDOTop

                        ' Same lower-span sum as the continuous case, but from the opening top and
                        ' with bar thickness included.
                        For k = 0 To intStartHorzChangeIndex
                            If InStr(strDirection, "Bottom to Top") > 0 Then
                                intHorzChangedIndex = k + 1
                            Else
                                intHorzChangedIndex = intNumHigh + intNumberVertical - k
                            End If
                            fltNewOffset += oGlass.Questions("Horizontal Specify " & intHorzChangedIndex).CurrentFloatValue
                            ' The first span gains half a bar to reach the first centerline and
                            ' each later span a full bar. Example: gaps of 4 and thickness 1 give
                            ' 4.5, 9.5 and 14.5.
                            If k = 0 Then
                                fltNewOffset += (Me.Grilleapp.BarThickness / 2)
                            Else
                                fltNewOffset += Me.Grilleapp.BarThickness
                            End If
                        Next

                        If InStr(strDirection, "Bottom to Top") > 0 Then
                            ' The first upper centerline is one gap plus one thickness past the
                            ' last lower centerline. Continuing the example, a gap of 4 gives
                            ' 19.5.
                            BarUpperYCoords(0) = fltNewOffset + oGlass.Questions("Horizontal Specify " & intStartHorzChangeIndex + 2).CurrentFloatValue + Me.Grilleapp.BarThickness
                        Else
                            BarUpperYCoords(0) = fltNewOffset + oGlass.Questions("Horizontal Specify " & intNumberVertical).CurrentFloatValue + Me.Grilleapp.BarThickness
                        End If
                        For k = 1 To UBound(BarUpperYCoords)
                            If InStr(strDirection, "Bottom to Top") > 0 Then
                                intHorzChangedIndex = intStartHorzChangeIndex + k + 2
                            Else
                                intHorzChangedIndex = intNumberVertical - k
                            End If
                            BarUpperYCoords(k) = BarUpperYCoords(k - 1) + oGlass.Questions("Horizontal Specify " & intHorzChangedIndex).CurrentFloatValue + Me.Grilleapp.BarThickness
                        Next

                    Case "Hub(s) Width"
                        ' This is a Diamond.
                    Case "Outside to Outside"
                        ' This is a Diamond.
                End Select
            End If

        End If

        ' Mirrored pair filling and the top-down question order can leave values out of order.
        ' Example: hub widths 9 and then 15 put slot 1 left of slot 0. Sorting ascending gives
        ' callers bars in left-to-right or start-to-end order.
        If Not (BarXCoords Is Nothing) Then Array.Sort(Of Single)(BarXCoords)
        If Not (BarYCoords Is Nothing) Then Array.Sort(Of Single)(BarYCoords)
        If Not (BarUpperYCoords Is Nothing) Then Array.Sort(Of Single)(BarUpperYCoords)

        ' Puts back the joinery settings saved at the start, so oJoineryInfo leaves this method
        ' with its original values.
        If RestoreJoiner Then
            oJoineryInfo.DivisionStartPoint = DivisionStartPoint_orig
            oJoineryInfo.LightSpeed_HeadOffset = LightSpeed_HeadOffset_orig
            oJoineryInfo.LightSpeed_LeftOffset = LightSpeed_LeftOffset_orig
            oJoineryInfo.LightSpeed_SillOffset = LightSpeed_SillOffset_orig
            oJoineryInfo.LightSpeed_RightOffset = LightSpeed_RightOffset_orig
        End If

    End Sub

End Class
