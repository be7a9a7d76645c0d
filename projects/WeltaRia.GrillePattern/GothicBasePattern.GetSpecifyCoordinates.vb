' Computes centerline positions for custom-specified horizontal (Y) and vertical (X) grille bars
' in gothic glass, using the answers stored in the glass's question set. The routine first reads
' the glass shape and joinery, then measures the daylight opening and counts the bars. It fills
' the Y array and then the X array according to the chosen specify type, and finally sorts both
' arrays ascending. Before the opening is measured, a daylight-opening override may be applied to
' the joinery info; it is undone at the end, so those joinery fields leave the method with the
' values they entered with. Either array comes back as Nothing when none of its "Changed"
' questions reads TRUE.
Partial Public MustInherit Class GothicBasePattern
    Inherits PatternLibrary

#Region "Pattern Layout"

    ''' <summary>
    ''' Both arrays are filled by reference, each sized one less than the count returned by
    ''' GetCSNumDLO. Any entry that no case writes stays at 0, and because the arrays are sorted
    ''' before return, those zeros end up first.
    ''' </summary>
    Public Overridable Sub GetSpecifyCoordinates(ByVal oGlass As Glass, ByRef BarXCoords() As Single, ByRef BarYCoords() As Single)
        Dim inclusiveDLOHeight As Single
        Dim inclusiveDLOWidth As Single
        Dim inclusiveDLOOffsetY As Single
        Dim inclusiveDLOOffsetX As Single
        Dim barThickness As Single
        Dim windowType As WindowTypes
        Dim CSNumDLO As Integer
        Dim CSNumDLOWidth As Integer
        Dim dloHas2Lines As Boolean
        Dim JoineryInfo As JoineryInfoGothic
        Dim windowOrientation As FacingTypes
        Dim divisionStartPoint As BasePatternLibrary.DivisionStartPointEnum
        Dim lightSpeed_HeadOffset As Single
        Dim lightSpeed_LeftOffset As Single
        Dim lightSpeed_SillOffset As Single
        Dim lightSpeed_RightOffset As Single

        ' The windowType filled here comes from the glass shape, not from window.WindowType. It
        ' chooses the quarter-round and full-ellipse branches for Hub(s) Width and Outside to
        ' Outside verticals.
        GetGlassShape(oGlass, windowType, windowOrientation)

        'get info about joinery
        JoineryInfo = GetJoineryTypeForPatternGothic(oGlass)

        'gothic cannot do the specify DLO typical at the DLO.  fake out these routines
        Dim bChangeDLOInfo As Boolean
        ' The start point and four offsets are saved here so they can be put back at the end,
        ' after the override below may have changed them.
        divisionStartPoint = JoineryInfo.DivisionStartPoint
        lightSpeed_HeadOffset = JoineryInfo.LightSpeed_HeadOffset
        lightSpeed_LeftOffset = JoineryInfo.LightSpeed_LeftOffset
        lightSpeed_SillOffset = JoineryInfo.LightSpeed_SillOffset
        lightSpeed_RightOffset = JoineryInfo.LightSpeed_RightOffset

        bChangeDLOInfo = False
        ' When this check passes, the opening is measured from the sight line with all four
        ' offsets at zero. GetDOWidth and GetDOHeight must run after this override so that they
        ' use it.
        If ShouldCustomSpecifyDLOTypesUseTrueDLO(oGlass, JoineryInfo) Then
            JoineryInfo.DivisionStartPoint = BasePatternLibrary.DivisionStartPointEnum.SightLine
            JoineryInfo.LightSpeed_HeadOffset = 0
            JoineryInfo.LightSpeed_LeftOffset = 0
            JoineryInfo.LightSpeed_SillOffset = 0
            JoineryInfo.LightSpeed_RightOffset = 0
            bChangeDLOInfo = True
        End If

        ' GetDOWidth fills inclusiveDLOOffsetY and inclusiveDLOWidth, which place the vertical (X)
        ' bars. GetDOHeight fills inclusiveDLOOffsetX and inclusiveDLOHeight, which place the
        ' horizontal (Y) bars.
        GetDOWidth(oGlass, Me.window, inclusiveDLOOffsetY, inclusiveDLOWidth, JoineryInfo)
        GetDOHeight(oGlass, Me.window, inclusiveDLOOffsetX, inclusiveDLOHeight, JoineryInfo)


        Dim cqDontLoad As Question
        ' dloHas2Lines is set only when this question exists, is visible and its answer contains
        ' "Phantom". It shifts the daylight-opening horizontals by half a bar thickness below.
        cqDontLoad = oGlass.Questions.Item("Lower Rectangle Pattern")
        If Not IsNothing(cqDontLoad) Then
            If cqDontLoad.Visible = True Then
                If InStr(cqDontLoad.CurrentStringValue, "Phantom") > 0 Then
                    dloHas2Lines = True
                End If
            End If
        End If

        'CS AND DLO MULLIONS
        GetCSNumDLO(oGlass, CSNumDLOWidth, CSNumDLO, JoineryInfo)
        ' There is one bar fewer than there are lites. For example, a CSNumDLOWidth of 4 gives an
        ' upper bound of 2, which means three vertical bars. A count of 1 gives an empty array
        ' with UBound -1, which the checks below skip.
        ReDim BarXCoords(CSNumDLOWidth - 2)
        ReDim BarYCoords(CSNumDLO - 2)

        barThickness = Grilleapp.BarThickness

        Dim i As Integer
        If Not BarYCoords Is Nothing Then
            If UBound(BarYCoords) >= 0 Then
                Dim bValue As Boolean = False
                ' The loop runs one past the bar upper bound, so it checks "Horizontal Changed 1"
                ' through "Horizontal Changed CSNumDLO". A single TRUE in any letter case is
                ' enough.
                For i = 0 To UBound(BarYCoords) + 1
                    If UCase(oGlass.Questions("Horizontal Changed " & i + 1).CurrentStringValue) = "TRUE" Then
                        bValue = True
                    End If
                Next
                If bValue = False Then
                    ' When no horizontal answer was marked as changed, Nothing is returned for the
                    ' horizontals.
                    BarYCoords = Nothing
                Else
                    '''''''''''
                    'horiz CSs
                    Dim strDirection As String
                    Dim customSpecifyType As String
                    customSpecifyType = oGlass.Questions.Item("Custom Specify Type").CurrentStringValue
                    ' Hub and Outside types are not used for horizontals. In that case the "Lower
                    ' Rectangle Specify Type" answer chooses the case below instead.
                    If customSpecifyType = "Hub(s) Width" Or customSpecifyType = "Outside to Outside" Then
                        'always do using DLO logic
                        customSpecifyType = oGlass.Questions.Item("Lower Rectangle Specify Type").CurrentStringValue
                    End If
                    ' When there is no direction question, the direction defaults to
                    ' bottom-to-top, except for the top-to-bottom daylight-opening type.
                    If Not oGlass.Questions.Item("Custom Specify Direction") Is Nothing Then
                        strDirection = oGlass.Questions.Item("Custom Specify Direction").CurrentStringValue
                    Else
                        strDirection = "Left to Right, Bottom to Top"
                        If customSpecifyType = "Daylight Opening (Left to Right, Top to Bottom)" Then
                            strDirection = "Left to Right, Top to Bottom"
                        End If
                    End If
                    ' Any specify type not listed here leaves every horizontal at 0.
                    Select Case customSpecifyType
                        Case "CL Coordinates from OS Unit"
                            ' Each answer is treated as an absolute centerline offset, added to
                            ' window.StartY.
                            For i = 0 To UBound(BarYCoords)
                                BarYCoords(i) = oGlass.Questions("Horizontal Specify " & i + 1).CurrentFloatValue + window.StartY
                            Next
                        Case "CL Coordinates from OS Glass (Baseline)"
                            For i = 0 To UBound(BarYCoords)
                                BarYCoords(i) = oGlass.Questions("Horizontal Specify " & i + 1).CurrentFloatValue + oGlass.StartY
                            Next
                        Case "CL Coordinates from OS Glass (Continuous)"
                            ' In the continuous types, each answer is the distance from the
                            ' previous bar's centerline. For example, with StartY 5 and answers 10
                            ' and 12, the bars land at 15 and 27.
                            BarYCoords(0) = oGlass.StartY + oGlass.Questions("Horizontal Specify 1").CurrentFloatValue
                            For i = 1 To UBound(BarYCoords)
                                BarYCoords(i) = BarYCoords(i - 1) + oGlass.Questions("Horizontal Specify " & i + 1).CurrentFloatValue
                            Next
                        Case "CL Coordinates from OS Unit (Continuous)"
                            BarYCoords(0) = window.StartY + oGlass.Questions("Horizontal Specify 1").CurrentFloatValue
                            For i = 1 To UBound(BarYCoords)
                                BarYCoords(i) = BarYCoords(i - 1) + oGlass.Questions("Horizontal Specify " & i + 1).CurrentFloatValue
                            Next
                        Case "Daylight Opening"
                            ' Each answer is a clear lite height between bar faces, so half a bar
                            ' is added on each side of every lite. For example, with offset 2, bar
                            ' 1 and answers 10 and 10, the bars land at 12.5 and 23.5.
                            BarYCoords(0) = inclusiveDLOOffsetX + oGlass.Questions("Horizontal Specify 1").CurrentFloatValue + barThickness / 2
                            For i = 1 To UBound(BarYCoords)
                                BarYCoords(i) = BarYCoords(i - 1) + barThickness / 2 + oGlass.Questions("Horizontal Specify " & i + 1).CurrentFloatValue + barThickness / 2
                            Next
                            ' With a phantom lower rectangle, only the last entry moves, by half a
                            ' bar. In the example above, 23.5 becomes 23.
                            If dloHas2Lines = True Then
                                For i = 0 To UBound(BarYCoords)
                                    If i = UBound(BarYCoords) Then
                                        BarYCoords(i) -= barThickness / 2
                                    End If
                                Next
                            End If
                        Case "Daylight Opening (Left to Right, Top to Bottom)"
                            ' This case works downward from the top of the opening. For example,
                            ' with offset 2, height 50, bar 1 and answer 10, the first bar is at
                            ' 41.5, or 42 when dloHas2Lines is set.
                            BarYCoords(0) = inclusiveDLOOffsetX + inclusiveDLOHeight - oGlass.Questions("Horizontal Specify 1").CurrentFloatValue - barThickness / 2
                            If dloHas2Lines = True Then
                                BarYCoords(0) += barThickness / 2
                            End If
                            For i = 1 To UBound(BarYCoords)
                                ' Each following bar sits a full bar plus the next lite height
                                ' below the previous one. With dloHas2Lines, only the second bar
                                ' (i = 1) gets its half bar added back.
                                BarYCoords(i) = BarYCoords(i - 1) - barThickness / 2 - oGlass.Questions("Horizontal Specify " & i + 1).CurrentFloatValue - barThickness / 2
                                If dloHas2Lines = True Then
                                    If i = 1 Then
                                        BarYCoords(i) += barThickness / 2
                                    End If
                                End If
                            Next
                    End Select
                    ' This step mirrors coordinates about the unit or glass. For example, with
                    ' StartY 0 and Height 60, a bar at 10 moves to 50. Daylight-opening type names
                    ' contain neither "OS Unit" nor "Glass", so those results are left as
                    ' computed, and entries of 0 or less are skipped.
                    If InStr(strDirection, "Top to Bottom") > 0 Then
                        For i = 0 To UBound(BarYCoords)
                            If BarYCoords(i) > 0 Then
                                If InStr(customSpecifyType, "OS Unit") > 0 Then
                                    BarYCoords(i) = window.StartY + window.Height - (BarYCoords(i) - window.StartY)
                                ElseIf InStr(customSpecifyType, "Glass") > 0 Then
                                    BarYCoords(i) = oGlass.StartY + oGlass.Height - (BarYCoords(i) - oGlass.StartY)
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If

        If Not BarXCoords Is Nothing Then
            If UBound(BarXCoords) >= 0 Then
                Dim bValue As Boolean = False
                ' This is the same changed check as for horizontals, using the "Vertical Changed"
                ' questions, one per lite.
                For i = 0 To UBound(BarXCoords) + 1
                    If UCase(oGlass.Questions("Vertical Changed " & i + 1).CurrentStringValue) = "TRUE" Then
                        bValue = True
                    End If
                Next
                If bValue = False Then
                    BarXCoords = Nothing
                Else
                    ''''''''''
                    'vertical CSs
                    Dim customSpecifyType As String
                    ' Verticals use this answer directly, with no substitution, and no direction
                    ' flip is applied to them afterwards.
                    customSpecifyType = oGlass.Questions.Item("Custom Specify Type").CurrentStringValue
                    'specify the tradnl vert mullions by XY or DLO
                    Select Case customSpecifyType
                        Case "CL Coordinates from OS Unit"
                            For i = 0 To UBound(BarXCoords)
                                BarXCoords(i) = oGlass.Questions("Vertical Specify " & i + 1).CurrentFloatValue + window.StartX
                            Next
                        Case "CL Coordinates from OS Glass (Baseline)"
                            For i = 0 To UBound(BarXCoords)
                                BarXCoords(i) = oGlass.Questions("Vertical Specify " & i + 1).CurrentFloatValue + oGlass.StartX
                            Next
                        Case "CL Coordinates from OS Glass (Continuous)"
                            BarXCoords(0) = oGlass.StartX + oGlass.Questions("Vertical Specify 1").CurrentFloatValue
                            For i = 1 To UBound(BarXCoords)
                                BarXCoords(i) = BarXCoords(i - 1) + oGlass.Questions("Vertical Specify " & i + 1).CurrentFloatValue
                            Next
                        Case "CL Coordinates from OS Unit (Continuous)"
                            BarXCoords(0) = window.StartX + oGlass.Questions("Vertical Specify 1").CurrentFloatValue
                            For i = 1 To UBound(BarXCoords)
                                BarXCoords(i) = BarXCoords(i - 1) + oGlass.Questions("Vertical Specify " & i + 1).CurrentFloatValue
                            Next
                        ' Both daylight-opening variants lay the verticals out left to right from
                        ' inclusiveDLOOffsetY, using the same half-bar arithmetic as the
                        ' horizontals.
                        Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                            BarXCoords(0) = inclusiveDLOOffsetY + oGlass.Questions("Vertical Specify 1").CurrentFloatValue + barThickness / 2
                            For i = 1 To UBound(BarXCoords)
                                BarXCoords(i) = BarXCoords(i - 1) + barThickness / 2 + oGlass.Questions("Vertical Specify " & i + 1).CurrentFloatValue + barThickness / 2
                            Next
                        Case "Hub(s) Width", "Outside to Outside"
                            ' At least two bars are needed here. A single vertical stays at 0.
                            If UBound(BarXCoords) >= 1 Then
                                Dim iHalfNum As Integer
                                Dim iNumCSsToSpec As Integer

                                Dim outerDistBetweenVertCSs As Single = 0
                                ' iHalfNum is the number of symmetric bar pairs. For example, a
                                ' count of 4 gives 3 bars and 1 pair, and a count of 5 gives 4
                                ' bars and 2 pairs.
                                If CSNumDLOWidth Mod 2 = 0 Then
                                    iHalfNum = CSNumDLOWidth / 2 - 1
                                Else
                                    iHalfNum = (CSNumDLOWidth - 1) / 2
                                End If

                                'if we're doing O-O, take the bar thickness out of the width
                                If customSpecifyType = "Outside to Outside" Then
                                    ' For Outside to Outside, the answer spans the outer bar
                                    ' faces, so subtracting one bar thickness gives the centerline
                                    ' spacing.
                                    outerDistBetweenVertCSs = barThickness
                                End If

                                ' Only the quarter-round and full-ellipse glass shapes are handled
                                ' here. Any other shape leaves these verticals at 0.
                                Select Case windowType
                                    Case WindowTypes.Quarter_Round1, WindowTypes.Quarter_Round2, WindowTypes.Quarter_Round3 'for quarter rounds, can only specify at odd numbers of CS
                                        For i = 1 To iHalfNum
                                            ' Answer i sets one pair placed symmetrically about
                                            ' the window center, filling the array from both ends
                                            ' inward. For example, with StartX 0, width 40 and
                                            ' answer 20, Hub(s) Width gives bars at 10 and 30,
                                            ' while Outside to Outside with bar 1 gives 10.5 and
                                            ' 29.5.
                                            BarXCoords(i - 1) = window.StartX + window.Width / 2 - ((oGlass.Questions("Vertical Specify " & i).CurrentFloatValue - outerDistBetweenVertCSs) / 2)
                                            BarXCoords(UBound(BarXCoords) - (i - 1)) = window.StartX + window.Width / 2 + ((oGlass.Questions("Vertical Specify " & i).CurrentFloatValue - outerDistBetweenVertCSs) / 2)
                                        Next
                                        ' An even count gives an odd number of bars, so the pairs
                                        ' leave the middle slot at 0. The first non-positive entry
                                        ' from index 1 onward is set to the window center; index 0
                                        ' is never checked.
                                        If CSNumDLOWidth Mod 2 = 0 Then 'always have odd number of mullions
                                            For i = 1 To UBound(BarXCoords)
                                                If BarXCoords(i) <= 0 Then
                                                    BarXCoords(i) = window.StartX + window.Width / 2
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    Case WindowTypes.Ellipse_Full 'special spec case
                                        'have to redefine CSNumDLO
                                        Dim iCSNumDLO As Integer
                                        iCSNumDLO = CSNumDLOWidth
                                        ' For ellipse glass, the number of pairs depends on
                                        ' window.WindowType. For the listed shapes, an even count
                                        ' n gives (n-2)/2 pairs and an odd count gives (n-1)/2, so
                                        ' both 6 and 5 give 2. Circle_Gothic gives n-1, and any
                                        ' other unit type gives 0, so no answers are read.
                                        If window.WindowType = WindowTypes.A_Shaped_Gothic Or window.WindowType = WindowTypes.Arch_Gothic Or window.WindowType = WindowTypes.Arch1_Gothic Or window.WindowType = WindowTypes.Arch2_Gothic Or window.WindowType = WindowTypes.D_Shaped_Gothic Or window.WindowType = WindowTypes.Quarter_Round1 Or window.WindowType = WindowTypes.Quarter_Round2 Or window.WindowType = WindowTypes.Quarter_Round3 Or window.WindowType = WindowTypes.Round_Gothic Then
                                            If (iCSNumDLO - 1) Mod 2 = 1 Then
                                                iNumCSsToSpec = (iCSNumDLO - 2) / 2
                                            Else
                                                iNumCSsToSpec = (iCSNumDLO - 1) / 2
                                            End If
                                        ElseIf window.WindowType = WindowTypes.Circle_Gothic Then
                                            iNumCSsToSpec = iCSNumDLO - 1
                                        End If
                                        For i = 1 To iNumCSsToSpec
                                            BarXCoords(i - 1) = window.StartX + window.Width / 2 - ((oGlass.Questions("Vertical Specify " & i).CurrentFloatValue - outerDistBetweenVertCSs) / 2)
                                            BarXCoords(UBound(BarXCoords) - (i - 1)) = window.StartX + window.Width / 2 + ((oGlass.Questions("Vertical Specify " & i).CurrentFloatValue - outerDistBetweenVertCSs) / 2)
                                        Next
                                        'have to clean up last bar for ellipse
                                        For i = 1 To UBound(BarXCoords)
                                            ' Unlike the quarter-round case, every non-positive
                                            ' entry after index 0 is moved to the center, not only
                                            ' the first one.
                                            If BarXCoords(i) <= 0 Then
                                                BarXCoords(i) = window.StartX + window.Width / 2
                                            End If
                                        Next
                                End Select
                            End If
                    End Select
                End If
            End If
        End If

        If Not BarXCoords Is Nothing Then
            ' Sorting ascending puts the bars in increasing coordinate order, however they were
            ' filled, whether in pairs from the outside in or from the top down.
            Array.Sort(BarXCoords)
        End If

        If Not BarYCoords Is Nothing Then
            Array.Sort(BarYCoords)
        End If

        'restore the joinery info
        If bChangeDLOInfo Then
            ' The start point and offsets saved earlier are put back, so the joinery object leaves
            ' with the values it had before the daylight-opening override.
            JoineryInfo.DivisionStartPoint = divisionStartPoint
            JoineryInfo.LightSpeed_HeadOffset = lightSpeed_HeadOffset
            JoineryInfo.LightSpeed_LeftOffset = lightSpeed_LeftOffset
            JoineryInfo.LightSpeed_SillOffset = lightSpeed_SillOffset
            JoineryInfo.LightSpeed_RightOffset = lightSpeed_RightOffset
        End If
    End Sub
#End Region

End Class
