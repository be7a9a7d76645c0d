' Works out custom grille bar centreline positions for one glass from its "Specify" questions and
' fills the caller's X and Y arrays by reference. The Number Wide and Number High answers set how
' many bars there are. The Custom Specify Type answer sets how each value is measured: absolute
' from the unit or the glass, cumulative, as clear daylight gaps, or as symmetric pairs about the
' centre. A Y array can be mirrored top to bottom, and either array comes back as Nothing when
' none of its "Changed" flags reads "True". The class members window, JoineryI and Grilleapp must
' be set before this runs.
Imports System.Math
Imports ZALDETIA.Glazing.CsdGlazing.Interface
Imports ZALDETIA.Glazing.DataAccessInterface
Imports ZALDETIA.Utilities.Geometry
Imports System.Linq


Partial Public Class GP25
    Inherits clsGrillePattern

    ''' <summary>
    ''' Returns absolute coordinates in the same space as window.StartX/StartY, one entry per bar,
    ''' so each array holds one fewer entry than there are spaces across that direction.
    ''' </summary>
    Private Sub GetSpecifyCoordinates(ByVal oGlass As Glass, ByRef BarXCoords() As Double, ByRef BarYCoords() As Double)
        Dim BarWidth, BarHeight As Single
        Dim bShiftCoords As Boolean
        Dim II As Integer
        Dim num_bars_wide As Integer
        Dim num_bars_high As Integer

        Dim DOX, DOStartX As Single
        Dim DOY, DOStartY As Single

        ' The daylight opening start and size are needed later by the Daylight Opening basis and
        ' by the top-to-bottom mirroring.
        GetDOWidth(oGlass, window, DOStartX, DOX, JoineryI)
        GetDOHeight(oGlass, window, DOStartY, DOY, JoineryI)


        num_bars_wide = oGlass.Questions.Item("Number Wide").CurrentFloatValue
        num_bars_high = oGlass.Questions.Item("Number High").CurrentFloatValue

        ' When the answers count bars rather than spaces, add one so that both variables count
        ' spaces from here on. For example, 3 bars becomes 4, ReDim(2) then gives 3 slots, and the
        ' bar count is the value minus one.
        If JoineryI.WideHighReference = WideHighReference.Number_Of_Bars Then
            num_bars_wide = num_bars_wide + 1
            num_bars_high = num_bars_high + 1
        End If

        ' With fewer than two spaces there is no bar, so the array is not resized and keeps
        ' whatever the caller passed in.
        If num_bars_wide >= 2 Then
            ReDim BarXCoords(num_bars_wide - 2)
        End If
        If num_bars_high >= 2 Then
            ReDim BarYCoords(num_bars_high - 2)
        End If

        Dim sBasisType, sDirection As String

        sBasisType = oGlass.Questions.Item("Custom Specify Type").CurrentStringValue

        ' The direction question may be absent. The fallback is bottom to top, except for the
        ' Daylight Opening variant whose type name says top to bottom.
        If Not oGlass.Questions.Item("Custom Specify Direction") Is Nothing Then
            sDirection = oGlass.Questions.Item("Custom Specify Direction").CurrentStringValue
        Else
            sDirection = "Left to Right, Bottom to Top"
            If sBasisType = "Daylight Opening (Left to Right, Top to Bottom)" Then
                sDirection = "Left to Right, Top to Bottom"
            End If
        End If

        ' Bars are treated as square. The same thickness serves as the default for
        ' PopulateBarThicknesses and as the starting Outside to Outside offset in both directions.
        BarWidth = Grilleapp.BarThickness
        BarHeight = BarWidth
        bShiftCoords = False

        ' Coordinates are only produced when at least one horizontal "Changed" flag is "True".
        If Not IsNothing(BarYCoords) Then
            Select Case sBasisType
                Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
                    For II = 0 To UBound(BarYCoords)
                        If oGlass.Questions.Item("Horizontal Changed " & II + 1).CurrentStringValue = "True" Then
                            bShiftCoords = True
                        End If
                    Next
                ' These bases take one more value than there are bars (the space after the last
                ' bar), so one extra flag is scanned.
                Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)", "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "Hub(s) Width", "Outside to Outside"
                    For II = 0 To UBound(BarYCoords) + 1
                        If oGlass.Questions.Item("Horizontal Changed " & II + 1).CurrentStringValue = "True" Then
                            bShiftCoords = True
                        End If
                    Next
            End Select
        End If

        ' With no changed flag the Y array is returned as Nothing, and all of the following Y work
        ' is skipped.
        If Not (bShiftCoords) Then BarYCoords = Nothing

        If Not IsNothing(BarYCoords) Then
            If UBound(BarYCoords) >= 0 Then
                Select Case sBasisType
                    ' Each value is an absolute distance from the unit's origin, for example 12
                    ' with window.StartY 100 gives 112.
                    Case "CL Coordinates from OS Unit"
                        For II = 0 To UBound(BarYCoords)
                            BarYCoords(II) = oGlass.Questions.Item("Horizontal Specify " & II + 1).CurrentFloatValue + window.StartY
                        Next
                    Case "CL Coordinates from OS Glass (Baseline)"
                        For II = 0 To UBound(BarYCoords)
                            BarYCoords(II) = oGlass.Questions.Item("Horizontal Specify " & II + 1).CurrentFloatValue + oGlass.StartY
                        Next
                    ' Values are cumulative: the first is measured from the glass edge and each
                    ' later one from the previous bar's centreline.
                    Case "CL Coordinates from OS Glass (Continuous)"
                        BarYCoords(0) = oGlass.StartY + oGlass.Questions.Item("Horizontal Specify 1").CurrentFloatValue
                        For II = 1 To UBound(BarYCoords)
                            BarYCoords(II) = BarYCoords(II - 1) + oGlass.Questions.Item("Horizontal Specify " & II + 1).CurrentFloatValue
                        Next
                    Case "CL Coordinates from OS Unit (Continuous)"
                        BarYCoords(0) = window.StartY + oGlass.Questions.Item("Horizontal Specify 1").CurrentFloatValue
                        For II = 1 To UBound(BarYCoords)
                            BarYCoords(II) = BarYCoords(II - 1) + oGlass.Questions.Item("Horizontal Specify " & II + 1).CurrentFloatValue
                        Next
                    ' Values are clear gaps between bar edges, so half of each neighbouring bar's
                    ' thickness is added. For example, DOStartY 10, gaps 20 and 15, and 1-thick
                    ' bars give 10+20+0.5 = 30.5, then 30.5+0.5+15+0.5 = 46.5.
                    Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                        Dim BarThicknesses() As Single
                        BarThicknesses = PopulateBarThicknesses(oGlass, JoineryI, "Horizontal", UBound(BarYCoords), BarHeight)
                        BarYCoords(0) = DOStartY + oGlass.Questions.Item("Horizontal Specify 1").CurrentFloatValue + BarThicknesses(0) / 2
                        For II = 1 To UBound(BarYCoords)
                            BarYCoords(II) = BarYCoords(II - 1) + BarThicknesses(II - 1) / 2 + oGlass.Questions.Item("Horizontal Specify " & II + 1).CurrentFloatValue + BarThicknesses(II) / 2
                        Next

                    Case "Hub(s) Width", "Outside to Outside"
                        Dim ubYCoords As Integer
                        Dim HalfBarNum As Integer
                        Dim BarThicknesses() As Single

                        ubYCoords = UBound(BarYCoords)
                        ' Symmetric placement needs at least two bars. With a single bar the array
                        ' keeps its ReDim default of zero.
                        If ubYCoords < 1 Then
                            Exit Select
                        End If
                        Dim Offset As Single
                        Offset = 0
                        If sBasisType = "Outside to Outside" Then Offset = BarHeight
                        'Gets halfbarnum
                        If (num_bars_high - 1) Mod 2 = 1 Then
                            ' With an odd bar count the centre bar is left out of the pairs. For
                            ' example, 4 spaces means 3 bars and one pair, while 5 spaces means 4
                            ' bars and two pairs.
                            HalfBarNum = (num_bars_high - 2) / 2
                        Else
                            HalfBarNum = (num_bars_high - 1) / 2
                        End If
                        BarThicknesses = PopulateBarThicknesses(oGlass, JoineryI, "Horizontal", UBound(BarYCoords), BarHeight)
                        For II = 1 To HalfBarNum
                            If sBasisType = "Outside to Outside" Then
                                Dim CntBarInx As Integer
                                CntBarInx = 0
                                If (BarThicknesses.Length Mod 2 = 1) Then
                                    CntBarInx = BarThicknesses.Length / 2
                                Else
                                    CntBarInx = (BarThicknesses.Length - 0.5)
                                End If
                                ' The specified value runs from the outside edge to the outside
                                ' edge of the two paired bars, so half of each bar's thickness is
                                ' removed to get the centre-to-centre span. For Hub(s) Width the
                                ' offset stays zero.
                                Offset = BarThicknesses(II - 1) / 2 + BarThicknesses(UBound(BarThicknesses) - (II - 1)) / 2
                            End If
                            ' Pair II sits at indices II-1 and its mirror from the end, each half
                            ' the span away from the window's middle. Positions are held relative
                            ' to window.StartY so that unset slots stay at zero.
                            BarYCoords(II - 1) = window.StartY + window.Height / 2 - (oGlass.Questions.Item("Horizontal Specify " & II).CurrentFloatValue - Offset) / 2
                            BarYCoords(II - 1) -= window.StartY

                            BarYCoords(UBound(BarYCoords) - (II - 1)) = window.StartY + window.Height / 2 + (oGlass.Questions.Item("Horizontal Specify " & II).CurrentFloatValue - Offset) / 2
                            BarYCoords(UBound(BarYCoords) - (II - 1)) -= window.StartY
                        Next

                        ' Any slot still at zero or below, such as the unpaired centre bar, goes
                        ' to the middle. For example, Height 100 with span 40 gives 30, 50 and 70.
                        ' Index 0 is not checked.
                        For II = 1 To UBound(BarYCoords)
                            If BarYCoords(II) <= 0 Then
                                BarYCoords(II) = window.Height / 2
                            End If
                        Next
                        ' Adds window.StartY back so that all Y values are absolute again.
                        For II = 0 To UBound(BarYCoords)
                            BarYCoords(II) += window.StartY
                        Next
                End Select
            End If


            ' Mirrors each positive Y within its reference range. For example, a window from 0 to
            ' 100 turns 30 into 70, and zero entries are left alone.
            If InStr(sDirection, "Top to Bottom") > 0 Then
                'Bar Y coordinate calculation
                For II = 0 To UBound(BarYCoords)
                    If BarYCoords(II) > 0 Then
                        ' "OS Unit" is tested before "Glass". Hub(s) Width and Outside to Outside
                        ' match none of the three tests, so their values are never mirrored.
                        If InStr(sBasisType, "OS Unit") > 0 Then
                            BarYCoords(II) = window.StartY + window.Height - (BarYCoords(II) - window.StartY)
                        ElseIf InStr(sBasisType, "Glass") > 0 Then
                            BarYCoords(II) = oGlass.StartY + oGlass.Height - (BarYCoords(II) - oGlass.StartY)
                        ElseIf InStr(sBasisType, "Daylight Opening") > 0 Then
                            BarYCoords(II) = DOStartY + DOY - (BarYCoords(II) - DOStartY)
                        End If
                    End If
                Next
            End If
        End If

        'Bar X coordinate calculation
        bShiftCoords = False
        ' Scans the vertical "Changed" flags. Unlike the Y scan, Hub(s) Width and Outside to
        ' Outside look at only one flag per bar here.
        If Not IsNothing(BarXCoords) Then
            Select Case oGlass.Questions.Item("Custom Specify Type").CurrentStringValue
                Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
                    For II = 0 To UBound(BarXCoords)
                        If oGlass.Questions.Item("Vertical Changed " & II + 1).CurrentStringValue = "True" Then
                            bShiftCoords = True
                        End If
                    Next
                Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)", "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                    For II = 0 To UBound(BarXCoords) + 1
                        If oGlass.Questions.Item("Vertical Changed " & II + 1).CurrentStringValue = "True" Then
                            bShiftCoords = True
                        End If
                    Next
                Case "Hub(s) Width", "Outside to Outside"
                    For II = 0 To UBound(BarXCoords)
                        If oGlass.Questions.Item("Vertical Changed " & II + 1).CurrentStringValue = "True" Then
                            bShiftCoords = True
                        End If
                    Next
            End Select
        End If

        ' With no changed flag the X array is returned as Nothing.
        If Not (bShiftCoords) Then
            BarXCoords = Nothing
        Else
            If Not IsNothing(BarXCoords) Then
                If UBound(BarXCoords) >= 0 Then
                    Select Case oGlass.Questions.Item("Custom Specify Type").CurrentStringValue
                        Case "CL Coordinates from OS Unit"
                            ' num_bars_wide - 2 equals UBound(BarXCoords), so every bar slot is
                            ' filled.
                            For II = 0 To num_bars_wide - 2
                                BarXCoords(II) = oGlass.Questions.Item("Vertical Specify " & II + 1).CurrentFloatValue + window.StartX
                            Next
                        Case "CL Coordinates from OS Glass (Baseline)"
                            For II = 0 To num_bars_wide - 2
                                BarXCoords(II) = oGlass.Questions.Item("Vertical Specify " & II + 1).CurrentFloatValue + oGlass.StartX
                            Next
                        ' Cumulative values work as for Y: the first from the glass edge, the rest
                        ' from the previous bar's centreline.
                        Case "CL Coordinates from OS Glass (Continuous)"
                            BarXCoords(0) = oGlass.StartX + oGlass.Questions.Item("Vertical Specify 1").CurrentFloatValue
                            For II = 1 To UBound(BarXCoords)
                                BarXCoords(II) = BarXCoords(II - 1) + oGlass.Questions.Item("Vertical Specify " & II + 1).CurrentFloatValue
                            Next
                        Case "CL Coordinates from OS Unit (Continuous)"
                            BarXCoords(0) = window.StartX + oGlass.Questions.Item("Vertical Specify 1").CurrentFloatValue
                            For II = 1 To UBound(BarXCoords)
                                BarXCoords(II) = BarXCoords(II - 1) + oGlass.Questions.Item("Vertical Specify " & II + 1).CurrentFloatValue
                            Next
                        ' Clear gaps between bar edges plus half-thicknesses, as in the matching Y
                        ' case, but measured from DOStartX.
                        Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                            Dim BarThicknesses() As Single
                            BarThicknesses = PopulateBarThicknesses(oGlass, JoineryI, "Vertical", UBound(BarXCoords), BarWidth)
                            BarXCoords(0) = DOStartX + oGlass.Questions.Item("Vertical Specify 1").CurrentFloatValue + BarThicknesses(0) / 2
                            For II = 1 To UBound(BarXCoords)
                                BarXCoords(II) = BarXCoords(II - 1) + BarThicknesses(II - 1) / 2 + oGlass.Questions.Item("Vertical Specify " & II + 1).CurrentFloatValue + BarThicknesses(II) / 2
                            Next
                        Case "Hub(s) Width", "Outside to Outside"
                            Dim HalfBarNum As Integer
                            Dim BarThicknesses() As Single

                            ' At least two bars are needed for the symmetric pairs, otherwise the
                            ' zero default is returned.
                            If UBound(BarXCoords) < 1 Then
                                Exit Select
                            End If
                            Dim Offset As Single
                            Offset = 0
                            ' sBasisType holds the same answer that this Select reads, so the
                            ' Outside to Outside test agrees with the case that was matched.
                            If sBasisType = "Outside to Outside" Then Offset = BarWidth

                            BarThicknesses = PopulateBarThicknesses(oGlass, JoineryI, "Vertical", UBound(BarXCoords), BarWidth)
                            'Gets halfbarnum
                            If (num_bars_wide - 1) Mod 2 = 1 Then
                                HalfBarNum = (num_bars_wide - 2) / 2
                            Else
                                HalfBarNum = (num_bars_wide - 1) / 2
                            End If
                            ' Each pair is centred on the window's middle width, computed relative
                            ' to window.StartX so that unfilled slots read as zero.
                            For II = 1 To HalfBarNum
                                If sBasisType = "Outside to Outside" Then
                                    Offset = BarThicknesses(II - 1) / 2 + BarThicknesses(UBound(BarThicknesses) - (II - 1)) / 2
                                End If
                                BarXCoords(II - 1) = window.StartX + window.Width / 2 - (oGlass.Questions.Item("Vertical Specify " & II).CurrentFloatValue - Offset) / 2
                                BarXCoords(II - 1) -= window.StartX

                                BarXCoords(UBound(BarXCoords) - (II - 1)) = window.StartX + window.Width / 2 + (oGlass.Questions.Item("Vertical Specify " & II).CurrentFloatValue - Offset) / 2
                                BarXCoords(UBound(BarXCoords) - (II - 1)) -= window.StartX
                            Next

                            ' The unpaired centre bar, still at zero, goes to the horizontal
                            ' middle.
                            For II = 1 To UBound(BarXCoords)
                                If BarXCoords(II) <= 0 Then
                                    BarXCoords(II) = window.Width / 2
                                End If
                            Next
                            ' Restores absolute X values. X coordinates are never mirrored,
                            ' whatever the direction answer says.
                            For II = 0 To UBound(BarXCoords)
                                BarXCoords(II) += window.StartX
                            Next
                    End Select
                End If
            End If
        End If
    End Sub

End Class
