Imports ZALDETIA.Interface
Imports ZALDETIA.Utilities
Imports TormeVex
Imports WeltaRia

Partial Public MustInherit Class GothicBasePattern
    Inherits PatternLibrary

#Region "Paradigm Grille Pattern Entry Points"

#Region " GetPreviousHorizontalGrilleBars "
    ''' <summary>
    ''' Collects horizontal bar positions that oGlass must line up with. It takes flat bars from
    ''' panes met before oGlass in the step walk, stepped bars midway between vertically
    ''' separated panes, and, when MatchTopEdgeDLO is set, a match-DLO bar plus evenly divided
    ''' bars below it. GetCustomPreviousBars gets the final say on the list.
    ''' </summary>
    Public Overridable Function GetPreviousHorizontalGrilleBars(ByVal oGlass As Glass) As ParadigmPlus.GrilleBarList
        'this code determines where the first portions of the stretcher will be placed for inner glass...stretcher for each divider window (IF NOT CUSTOM WINDOW WITH LARGER)
        Dim sBarThickness As Single, dDOStartY As Double(), fBarStartX As Single, fHPrevLight As Single, fVPrevLight As Single, fIntX As Single, fIntY As Single
        Dim bGlassAdded As Boolean, oMyBar As GrilleBar, iCount As Integer, oExistBar As GrilleBar, iCount0 As Integer, bMatchStartDetail As Boolean
        Dim oJoinery As JoineryInfoGothic, oUpGlass As Glass, bMatchTopDLO As Boolean, fBarHeight As Single, fDOWidth As Single, fBarOffset As Single
        Dim oBarLeft As ParadigmPlus.GrilleBar, oCurGlass As Glass, oLeftGlass As Glass, fMidStepGlassHeight As Single, fDOStartY As Single, iCount1 As Integer
        Dim oCurWindow As WeltaRia.AWindow, eWinType As WindowTypes, ePieceType As FacingTypes, iCount2 As Integer, iCount3 As Integer, iCount4 As Integer
        Dim bDownedGlassRecorded As Boolean, fBottomOfDownedGlass As Single, fGlassTopForStretcher As Single, fGlassBottomForStretcher As Single
        Dim oMoldingGlass As Glass, oExistMoldingGlass As Glass, bMatch As Boolean, oSpecialWindow As Window, fBarMaxOffset As Single
        Dim fSingleGlassBarOffset As Single, bPrvH As Boolean, fGripLength As Single, bNotAddCalc As Boolean, fDivisionAmount As Single
        Dim bHasStepBelow As Boolean, fCalcFromStartY As Single, oTempBar As GrilleBar, fCalcToStartY As Single, fGlassHt As Single, fPrvVLightWidth As Single, oLightSpeedOffsets As BasePatternLibrary.JoineryInfo, fCustomMatchDLO As Single
        Dim fTotalOffset As Single, oCustomHeader As WeltaRia.CustomHeader
        Dim fMidCustomHdrCalc As Single, fMidCustomHdrTransom As Single, fMidCustomHdrVertical As Single, bDescending As Boolean, fThreshold As Single
        Dim fWindowThresholdAdjustment As Single, bWindowThresholdAdjustmentFound As Boolean, bCustomGlass As Boolean
        Dim fDownedGlassHeight As Single, fAdjacentGlassInWindowTest As Double, bFirstGlassInWindow As Boolean, fSprBarYLoc As Single
        Dim fTransomHtForTotal As Single, fTransomBarHt As Single
        Dim fSPBar As Single, fBarTopDivLoc As Single, fBarBottomDivLoc As Single, bMatchCustomHeaderBarTop As Boolean, iDim1 As Integer

        Dim oHBars As WeltaRia.GrilleBarList = New WeltaRia.GrilleBarList
        oCustomHeader = Nothing
        oUpGlass = Nothing

        GetGlassShape(oGlass, eWinType, ePieceType)

        fBarBottomDivLoc = 0.0F
        ' Starts high so that the first sorted bar Y always replaces it; it only ever moves
        ' down to smaller DrawStartY values.
        fPrvVLightWidth = 999
        ' Once a division count falls below one this turns False and is never set back, so
        ' later steps skip the stretcher scan.
        bPrvH = True

        ' oBarLeft only carries the best stretcher Y found. A DrawStartY of 0 means none was
        ' found, and the match-DLO bar is then skipped.
        oBarLeft = New ParadigmPlus.GrilleBar()

        oBarLeft.DrawStartY = 0.0F

        oJoinery = GetJoineryTypeForPatternGothic(oGlass)

        ' Left as Nothing so the IsNothing tests skip sorting and division when no bar lies
        ' above the window bottom.
        dDOStartY = Nothing

        'work window by window that contains glass then work step by step below current step
        If grilleEngine IsNot Nothing Then
            sBarThickness = Grilleapp.BarThickness

            fDOStartY = oGlass.DOStartY
            ' fCalcToStartY is the exclusive lower limit for accepted bar Y values. For these
            ' shaped panes the transom-location measurement is read without a Nothing check,
            ' so the window must carry it.
            Select Case oGlass.GlassShape
                Case WindowTypes.window_Specialty_Trapezoid, WindowTypes.window_Specialty_TrapezoidLongTop
                    fCalcToStartY = window.StartY + window.Dimensions.FindByType(MeasurementTypes.Circle_Transom_Location_From_Top).Value
                Case WindowTypes.window_Specialty_Gothic, WindowTypes.window_Specialty_OGee, WindowTypes.window_Specialty_StrCornerArch
                    fCalcToStartY = window.StartY + window.Dimensions.FindByType(MeasurementTypes.Circle_Transom_Location_From_Top).Value
                Case WindowTypes.window_Specialty_Arch_VerySegmental
                    ' Example: DOStartY 10, DOHeight 40, DOWidth 30, bar 1 gives 10 + 40 - 15
                    ' - 0.5 = 34.5.
                    fCalcToStartY = oGlass.DOStartY + oGlass.DOHeight - oGlass.DOWidth / 2 - sBarThickness / 2
                Case WindowTypes.window_Specialty_Lancet
                    fCalcToStartY = window.StartY + window.Dimensions.FindByType(MeasurementTypes.Circle_Transom_Location_From_Top).Value
                Case Else
                    fCalcToStartY = fDOStartY + oGlass.DOHeight
            End Select

            'start stepping down till i find the current step then record all glass under the current glass and put bars in.
            For Each oCurStep As [Step] In grilleEngine.Steps
                oCurWindow = oCurStep.window
                If oCurWindow.Dimensions.FindByType(MeasurementTypes.CH_Spr_Line_Offset_from_Line) IsNot Nothing Then
                    fSingleGlassBarOffset = oCurWindow.Dimensions.FindByType(MeasurementTypes.CH_Spr_Line_Offset_from_Line).Value
                Else
                    fSingleGlassBarOffset = 0
                End If
                'first check for current glass and glass to the right of current glass that contains a grille pattern
                If oCurWindow.Grillepattern IsNot Nothing Then
                    'now look for glass in current step to the right of current glass
                    For Each oCurGlass In oCurWindow.glass
                        ' The jump leaves oCurGlass on oGlass, which is what ends the step
                        ' walk further down.
                        If oCurGlass Is oGlass Then
                            GoTo done2
                        End If
                        For Each oExistBar In oCurWindow.Grillepattern.GrilleBars
                            fBarStartX = 0.0F
                            ' Radial and meeting-rail types fall through with fBarStartX still
                            ' 0, so the test at 105 drops them.
                            Select Case oExistBar.GrilleBarType
                                Case GrilleBarTypes.Curved_Gothic_Radial, GrilleBarTypes.Radial_MeetingRail, GrilleBarTypes.Radial_ZMeetingRail
                                Case Else
                                    'if bar not endlinebar...
                                    If oExistBar.DrawStartY + sBarThickness / 2 > oExistBar.DrawEndY And oExistBar.DrawStartY - sBarThickness / 2 < oExistBar.DrawEndY Then
                                        'then yi must be the right side of the horizontal plane
                                        fBarStartX = oExistBar.DrawStartY
                                    ElseIf oExistBar.GrilleBarType = GrilleBarTypes.Curved_Gothic_Radial AndAlso (window.WindowType = WindowTypes.window_Specialty_Arch_Segmental Or window.WindowType = WindowTypes.window_Specialty_Eyebrow Or window.WindowType = WindowTypes.window_Specialty_Lancet) Then 'this code makes sure Spr Offset bottom curve starts at Spr Line Offset
                                        If oExistBar.DrawStartY > oExistBar.DrawEndY Then
                                            fBarStartX = oExistBar.DrawStartY
                                        Else
                                            fBarStartX = oExistBar.DrawEndY
                                        End If
                                    End If
                            End Select

                            ' fBarStartX holds a Y value here. A Y of 0 or less is treated as
                            ' no bar found.
                            If fBarStartX > 0.0F Then
                                'now determine if to add this curve
                                fIntX = oExistBar.DrawStartX + (oExistBar.DrawEndX - oExistBar.DrawStartX) / 2
                                fIntY = oExistBar.DrawStartY + (oExistBar.DrawEndY - oExistBar.DrawStartY) / 2
                                ' The bar's midpoint must lie strictly inside this pane's DO,
                                ' so bars drawn for other panes in the same window are
                                ' ignored.
                                If fIntX > oCurGlass.DOStartX And fIntX < oCurGlass.DOStartX + oCurGlass.DOWidth _
                                    And fIntY > oCurGlass.DOStartY And fIntY < oCurGlass.DOStartY + oCurGlass.DOHeight Then
                                    ' The bar is kept only strictly between the top of
                                    ' oGlass's DO and fCalcToStartY.
                                    If fBarStartX > fDOStartY And fBarStartX < fCalcToStartY Then
                                        'now make sure not already done
                                        bGlassAdded = False
                                        For iCount0 = 0 To oHBars.Count - 1
                                            oTempBar = CType(oHBars.Item(iCount0), GrilleBar)
                                            ' Duplicates are matched at two decimals. For
                                            ' example, 12.344 and 12.336 both become 12.34 and
                                            ' count as the same bar.
                                            If System.Math.Round(oTempBar.DrawStartY, 2) = System.Math.Round(fBarStartX, 2) Then
                                                bGlassAdded = True
                                                Exit For
                                            End If
                                        Next
                                        If Not bGlassAdded Then
                                            ' A bar of any other type is replaced by a new flat
                                            ' Radial_Appearance bar at the same Y. A
                                            ' Radial_Appearance bar is added as it is.
                                            If oExistBar.GrilleBarType <> GrilleBarTypes.Radial_Appearance Then
                                                oMyBar = New GrilleBar()
                                                oMyBar.DrawStartY = fBarStartX
                                                oMyBar.DrawEndY = fBarStartX
                                                oMyBar.GrilleBarType = GrilleBarTypes.Radial_Appearance
                                                oHBars.Add(oMyBar)
                                            Else
                                                oHBars.Add(oExistBar)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If
done2:              'now get middle horizontal part of stepper....find existing glass with divider between it and the current glass, and below the current glass
                ' A stepped bar is only possible when the step's window holds two or more
                ' panes.
                If oCurWindow.glass.Count > 1 Then
                    'since only one theoretical opening per step, easy to assume left glass is the part of the stepper bar....maybe later could be refined
                    For iCount1 = 0 To oCurWindow.glass.Count - 1
                        For iCount2 = iCount1 + 1 To oCurWindow.glass.Count - 1
                            bNotAddCalc = False
                            ' A pair counts only when one pane's DO ends in Y before the
                            ' other's begins. oLeftGlass is the one that ends first, and
                            ' oUpGlass is the other. Panes that overlap in Y are skipped.
                            If oCurWindow.glass.Item(iCount1).DOStartY + oCurWindow.glass.Item(iCount1).DOHeight < oCurWindow.glass.Item(iCount2).DOStartY Then
                                oLeftGlass = oCurWindow.glass.Item(iCount1)
                                oUpGlass = oCurWindow.glass.Item(iCount2)
                            ElseIf oCurWindow.glass.Item(iCount2).DOStartY + oCurWindow.glass.Item(iCount2).DOHeight < oCurWindow.glass.Item(iCount1).DOStartY Then
                                'must be other glass piece upglass with also contained in horizontal plane
                                oLeftGlass = oCurWindow.glass.Item(iCount2)
                                oUpGlass = oCurWindow.glass.Item(iCount1)
                            Else
                                bNotAddCalc = True
                            End If
                            'now make sure oLeftGlass and oUpGlass are in the same horizontal 'plane
                            If Not bNotAddCalc Then
                                'at the top left corner put the stepped grille bar.....now determine if there is a glass block between oLeft and oUp
                                'but first make sure current glass block, oLeftGlass, and oUpGlass are in displayed in the same horizontal plane
                                'then the current glass block between current glass and glass on the left
                                For iCount3 = 0 To glass.Count - 1
                                    If oLeftGlass.DOStartY + oLeftGlass.DOHeight < glass.Item(iCount3).DOStartY _
                                        And glass.Item(iCount3).DOStartY + glass.Item(iCount3).DOHeight < oUpGlass.DOStartY Then
                                        bNotAddCalc = True
                                    End If
                                Next
                            End If
                            If Not bNotAddCalc Then
                                'now make sure oLeftGlass and oUpGlass are in the same horizontal 'plane
                                'and thus i Can find the center of the gap between the oLeft and oUp
                                'starty is easy...find center between bottom of glass block above and side glass block
                                fBarStartX = oLeftGlass.DOStartY + oLeftGlass.DOHeight + (oUpGlass.DOStartY - (oLeftGlass.DOStartY + oLeftGlass.DOHeight)) / 2
                                'make sure within window
                                If fBarStartX > fDOStartY And fBarStartX < fCalcToStartY Then
                                    'now see if this curve already done
                                    bGlassAdded = False
                                    For iCount0 = 0 To oHBars.Count - 1
                                        oExistBar = CType(oHBars.Item(iCount0), GrilleBar)
                                        If System.Math.Round(oExistBar.DrawStartY, 2) = System.Math.Round(fBarStartX, 2) Then
                                            bGlassAdded = True
                                            Exit For
                                        End If
                                    Next
                                    If Not bGlassAdded Then
                                        'now can add stepped bar
                                        oMyBar = New GrilleBar()
                                        oMyBar.DrawStartY = fBarStartX
                                        oMyBar.DrawEndY = fBarStartX
                                        oHBars.Add(oMyBar)
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If

                ' The match-DLO division runs inside the step walk as well as after it. This
                ' pass only feeds fBarBottomDivLoc, fPrvVLightWidth, bPrvH and oBarLeft.
                If oJoinery.MatchTopEdgeDLO Then
                    'now determine grille bars strictly thru dlo bars
                    'get height and dlo Height/width of current window's top left glass
                    GetDOHeight(oGlass, window, fBarHeight, fBarOffset, oJoinery)
                    'update fDOWidth to be dow from window since all divisions will match dow
                    GetDOWidth(oGlass, window, fSPBar, fDOWidth, oJoinery)

                    'get grille bars based on fBarOffset and fSPVertBar

                    GetDOHeight(oGlass, window, fBarHeight, fBarOffset, oJoinery)
                    ' Very segmental and lancet panes measure the grip from the springline
                    ' rather than from the DO bottom.
                    If oGlass.GlassShape = WindowTypes.window_Specialty_Arch_VerySegmental Then
                        fBarOffset = fBarOffset - fDOWidth / 2 + oJoinery.SpringlineBarOffset
                    ElseIf oGlass.GlassShape = WindowTypes.window_Specialty_Lancet Then
                        fBarOffset = window.Dimensions.FindByType(MeasurementTypes.Circle_Transom_Location_From_Top).Value - fBarHeight + oJoinery.SpringlineBarOffset
                        'removed slb from the above calc
                    End If

                    'Make sure not the bottom glass of the window
                    iCount0 = 0
                    For Each oMyBar In oHBars

                        ' Only bars strictly above the window's bottom edge take part in the
                        ' division.
                        If oMyBar.DrawStartY < window.StartY + window.Height Then
                            'put this point in a horizontal array for sorting
                            GrillePatternHelperFunctions.ResetArray(dDOStartY, iCount0)
                            dDOStartY(iCount0) = oMyBar.DrawStartY
                            iCount0 += 1
                        End If


                    Next

                    If Not IsNothing(dDOStartY) Then
                        ' After the ascending sort, fBarBottomDivLoc ends as the largest Y,
                        ' and fDivisionAmount is the last gap. Example: fBarHeight 5 and
                        ' sorted 10, 18, 26 give fBarBottomDivLoc 26, fDivisionAmount 8 and
                        ' fPrvVLightWidth 10.
                        System.Array.Sort(dDOStartY)
                        'update fBarTopDivLoc, fBarBottomDivLoc, fDivisionAmount
                        fBarTopDivLoc = fBarHeight
                        fHPrevLight = fBarTopDivLoc

                        For iCount = 0 To UBound(dDOStartY)
                            oMyBar = New ParadigmPlus.GrilleBar(GrilleBarTypes.Radial_Appearance)

                            oMyBar.DrawStartY = CSng(dDOStartY(iCount))
                            Select Case oMyBar.GrilleBarType
                                Case GrilleBarTypes.Radial_Appearance
                                    If oMyBar.DrawStartY > fBarBottomDivLoc Then
                                        fBarBottomDivLoc = oMyBar.DrawStartY
                                    End If

                                    If oMyBar.DrawStartY < fPrvVLightWidth Then
                                        fPrvVLightWidth = oMyBar.DrawStartY
                                    End If
                                    fDivisionAmount = oMyBar.DrawStartY - fHPrevLight
                                    fHPrevLight = oMyBar.DrawStartY
                            End Select
                        Next

                        If fDivisionAmount > 0 And fBarBottomDivLoc > 0 Then
                            'get fDivision based on:
                            fGripLength = fBarTopDivLoc + fBarOffset - (fBarBottomDivLoc + Grilleapp.BarThickness / 2)


                            ' As in the later pass, fDivisionAmount is positive here before
                            ' dividing.
                            fMidCustomHdrCalc = GeneralMath.Round(fGripLength / fDivisionAmount, 0, GeneralMath.RoundDirection.Up)
                            Select Case oGlass.GlassShape
                                Case WindowTypes.window_Specialty_Gothic
                                    ' For Gothic panes the springline bar Y is computed for
                                    ' the total bar count, then shifted by window.StartY into
                                    ' window coordinates. One division is then taken off.
                                    fSprBarYLoc = GetSprBarYLoc(oGlass, window, oJoinery, fMidCustomHdrCalc + oHBars.Count - 1)
                                    fSprBarYLoc = fSprBarYLoc + window.StartY
                                    ''fSprBarYLoc - calculates the y location for the half circle calc
                                    fGripLength = fSprBarYLoc - fBarBottomDivLoc
                                    fMidCustomHdrCalc = fMidCustomHdrCalc - 1
                            End Select

                            If fMidCustomHdrCalc < 1 Then
                                bPrvH = False
                            End If
                            If bPrvH Then
                                'now cycle thru all other glass in window
                                For Each oStretcherGlass As Glass In oCurWindow.glass
                                    'check to see if the iDiv based on each glass block is
                                    'bigger than the other cases
                                    oLightSpeedOffsets = oJoinery
                                    ' The light-speed head and side offsets come from each
                                    ' scanned window's own Grilleapp, not from this window's.
                                    oLightSpeedOffsets.LightSpeedHeightOffset = oCurWindow.Grilleapp.LightSpeedOffsetHead
                                    oLightSpeedOffsets.LightSpeedWidthOffset = oCurWindow.Grilleapp.LightSpeedOffsetSide

                                    GetDOHeight(oStretcherGlass, oCurWindow, fGlassTopForStretcher, fGlassBottomForStretcher, oLightSpeedOffsets)

                                    ' The sum from GetDOHeight is kept only if it lies below
                                    ' fBarTopDivLoc + fBarOffset and above the best so far, so
                                    ' the largest such value wins.
                                    If (fGlassTopForStretcher + fGlassBottomForStretcher) < fBarTopDivLoc + fBarOffset AndAlso (fGlassTopForStretcher + fGlassBottomForStretcher) > oBarLeft.DrawStartY Then

                                        oBarLeft.DrawStartY = fGlassTopForStretcher + fGlassBottomForStretcher
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If

                ' This test reads whatever pane the glass loops above left in oCurGlass. The
                ' jump at 85 is what normally leaves it on oGlass.
                If oCurGlass Is oGlass Then
                    'finally done with this step
                    Exit For
                End If
            Next
        End If

        ' This runs after the step walk and before the match-DLO pass below, which reads
        ' oHBars again.
        GetPreviousHorizontalMulls(oGlass, window, oHBars)

        If oJoinery.MatchTopEdgeDLO Then
            'add Match top DLO code....grab match DLO glass in step above from GetPreviousLightSpeedOffset
            If Not IsNothing(oBarLeft) AndAlso oBarLeft.DrawStartY > 0 Then
                'then found matching dlo glass block in window above, put it in....
                oMyBar = New ParadigmPlus.GrilleBar()
                ' The match-DLO bar sits MatchDLOOffset past the best stretcher Y.
                oMyBar.DrawStartY = oBarLeft.DrawStartY + oJoinery.MatchDLOOffset
                oMyBar.DrawEndY = oBarLeft.DrawStartY + oJoinery.MatchDLOOffset
                bGlassAdded = False
                'now check glass not already in the list
                For Each oExistBar In oHBars
                    If System.Math.Round(oExistBar.DrawStartY, 2) = System.Math.Round(oMyBar.DrawStartY, 2) Then
                        bGlassAdded = True
                        Exit For
                    End If
                Next
                ' bMatchCustomHeaderBarTop is set only when this bar is actually added. If its
                ' Y is already in the list, no division bars follow.
                If Not bGlassAdded Then
                    bMatchCustomHeaderBarTop = True

                    oHBars.Add(oMyBar)
                End If
            End If


            ''Make sure not the bottom glass of the window
            iCount0 = 0
            For Each oMyBar In oHBars

                If oMyBar.DrawStartY < window.StartY + window.Height Then
                    'put this point in a horizontal array for sorting
                    GrillePatternHelperFunctions.ResetArray(dDOStartY, iCount0)
                    dDOStartY(iCount0) = oMyBar.DrawStartY
                    iCount0 += 1
                End If


            Next

            If Not IsNothing(dDOStartY) Then
                System.Array.Sort(dDOStartY)
                'update fBarTopDivLoc, fBarBottomDivLoc, fDivisionAmount

                'now determine grille bars strictly thru dlo bars
                'get height and dlo Height/width of current window's top left glass
                GetDOWidth(oGlass, window, fSPBar, fDOWidth, oJoinery)

                GetDOHeight(oGlass, window, fBarHeight, fBarOffset, oJoinery)

                If oGlass.GlassShape = WindowTypes.window_Specialty_Arch_VerySegmental Then
                    fBarOffset = fBarOffset - fDOWidth / 2 + oJoinery.SpringlineBarOffset
                ElseIf oGlass.GlassShape = WindowTypes.window_Specialty_Lancet Then
                    fBarOffset = window.Dimensions.FindByType(MeasurementTypes.Circle_Transom_Location_From_Top).Value - fBarHeight + oJoinery.SpringlineBarOffset
                End If

                ' fBarBottomDivLoc and fPrvVLightWidth are not reset, so they keep the
                ' extremes seen in the step-walk pass too.
                fBarTopDivLoc = fBarHeight
                fHPrevLight = fBarTopDivLoc

                For iCount = 0 To UBound(dDOStartY)
                    oMyBar = New ParadigmPlus.GrilleBar(GrilleBarTypes.Radial_Appearance)

                    oMyBar.DrawStartY = CSng(dDOStartY(iCount))
                    Select Case oMyBar.GrilleBarType
                        Case GrilleBarTypes.Radial_Appearance
                            If oMyBar.DrawStartY > fBarBottomDivLoc Then
                                fBarBottomDivLoc = oMyBar.DrawStartY
                            End If

                            If oMyBar.DrawStartY < fPrvVLightWidth Then
                                fPrvVLightWidth = oMyBar.DrawStartY
                            End If
                            fDivisionAmount = oMyBar.DrawStartY - fHPrevLight
                            fHPrevLight = oMyBar.DrawStartY

                    End Select
                Next

                ' Both values must be positive, which guards the division just below.
                If fDivisionAmount > 0 And fBarBottomDivLoc > 0 Then
                    'get fDivision based on:
                    fGripLength = fBarTopDivLoc + fBarOffset - fBarBottomDivLoc
                    fMidCustomHdrCalc = GeneralMath.Round(fGripLength / fDivisionAmount, 0, GeneralMath.RoundDirection.Up)
                    Select Case oGlass.GlassShape
                        Case WindowTypes.window_Specialty_Gothic
                            fSprBarYLoc = GetSprBarYLoc(oGlass, window, oJoinery, fMidCustomHdrCalc + oHBars.Count - 1)
                            fSprBarYLoc = fSprBarYLoc + window.StartY
                            ''fSprBarYLoc - calculates the y location for the half circle calc
                            fGripLength = fSprBarYLoc - fBarBottomDivLoc
                            fMidCustomHdrCalc = fMidCustomHdrCalc - 1
                    End Select
                    ' For CLsubtract this is the centre-to-centre spacing. Example: grip 24
                    ' and count 3 give 8.
                    fDivisionAmount = fGripLength / fMidCustomHdrCalc
                    Select Case oJoinery.DivisionType
                        ' The glass-opening spacing removes half a bar at the top, another
                        ' half for arched, Gothic and lancet panes, and the bars between
                        ' openings. Example: grip 24, bar 1, Gothic, count 3 gives (23 - 2) /
                        ' 3 = 7. The bars then land 7 + 1 = 8 apart.
                        Case Is = BasePatternLibrary.DivisionType.GlassLtOpening
                            fGripLength = fGripLength - (Grilleapp.BarThickness / 2)
                            Select Case oGlass.GlassShape
                                Case WindowTypes.window_Specialty_Arch_VerySegmental, WindowTypes.window_Specialty_Gothic
                                    fGripLength = fGripLength - (Grilleapp.BarThickness / 2)
                                Case WindowTypes.window_Specialty_Lancet
                                    fGripLength = fGripLength - (Grilleapp.BarThickness / 2)
                            End Select
                            fDivisionAmount = (fGripLength - ((fMidCustomHdrCalc - 1) * Grilleapp.BarThickness)) / fMidCustomHdrCalc
                    End Select

                    ' Gothic and OGee windows get one more division bar. This test uses
                    ' window.WindowType, not the glass shape.
                    iDim1 = CInt((fMidCustomHdrCalc - 1))
                    Select Case window.WindowType
                        Case WindowTypes.window_Specialty_Gothic, WindowTypes.window_Specialty_OGee
                            iDim1 = CInt(fMidCustomHdrCalc)
                    End Select
                    If bMatchCustomHeaderBarTop Then
                        ' The first new bar is placed after the last item in oHBars. Each
                        ' later one follows the previous computed position, whether or not
                        ' that bar was added.
                        fCalcFromStartY = oHBars.Item(oHBars.Count - 1).DrawStartY
                        For iCount = 1 To iDim1
                            oMyBar = New ParadigmPlus.GrilleBar()
                            Select Case oJoinery.DivisionType
                                Case BasePatternLibrary.DivisionType.CLsubtract
                                    oMyBar.DrawStartY = fCalcFromStartY + fDivisionAmount
                                Case DivisionType.GlassLtOpening
                                    oMyBar.DrawStartY = fCalcFromStartY + fDivisionAmount + Grilleapp.BarThickness
                            End Select
                            oMyBar.DrawEndY = oMyBar.DrawStartY
                            fCalcFromStartY = oMyBar.DrawStartY
                            'now check glass not already in the list
                            bGlassAdded = False
                            For Each oExistBar In oHBars
                                If System.Math.Round(oExistBar.DrawStartY, 2) = System.Math.Round(oMyBar.DrawStartY, 2) Then
                                    bGlassAdded = True
                                    Exit For
                                End If
                            Next
                            If Not bGlassAdded Then
                                oHBars.Add(oMyBar)
                            End If
                        Next
                    End If

                End If
            End If
        End If

        ' Custom bars are applied last, so they can override everything gathered above.
        oHBars = GetCustomPreviousBars(oGlass, oHBars, oJoinery)

        Return oHBars
    End Function
#End Region

#Region " GetPreviousVerticalGrilleBars "

    ''' <summary>
    ''' The vertical counterpart of the above. It gathers vertical bars crossing oGlass from
    ''' panes reached before it, stepped bars midway between horizontally separated panes, and
    ''' the centres of gaps between windows in adjacent grid columns.
    ''' </summary>
    Public Overridable Function GetPreviousVerticalGrilleBars(ByVal oGlass As Glass) As ParadigmPlus.GrilleBarList
        'this code determines where the first portions of the stretcher will be placed for inner glass...stretcher for each divider window
        Dim fBarOffset As Single, bGlassAdded As Boolean, oMyBar As GrilleBar, iCount As Integer, oExistBar As GrilleBar, bMatchStartDetail As Boolean
        Dim oJoinery As JoineryInfoGothic, oRightGlass As Glass, bMatchLeftDLO As Boolean, bMatch As Boolean, bPrvV As Boolean
        Dim oDoor As WeltaRia.Window, fDOFrameThicknessRight As Single, fDOFrameThicknessLeft As Single, vBarStartX As Single
        Dim oCurGlass As Glass, oLeftGlass As Glass = Nothing, oRightGlass1 As Glass = Nothing, iCount1 As Integer, iCount2 As Integer, iCount3 As Integer, bNotAddCalc As Boolean
        Dim oCurWindow As WeltaRia.Window, dDOStartY As Double(), fDOStartY As Single, oVGrilleBars As New WeltaRia.GrilleBarList, iCount0 As Integer
        Dim fBarStartY As Single, oFrontStep As WeltaRia.Step = Nothing
        Dim fIntX As Single, fIntY As Single, oNextWindow As WeltaRia.AWindow

        Dim nWindowCount2 As Integer
        Dim oFrontWin As WeltaRia.Window, fFSWLeftBound As Single, fFSWRightBound As Single

        Dim fSpacing As Single
        Dim oCustomHeader As WeltaRia.CustomHeader = Nothing
        Dim oUpGlass As Glass = Nothing, bUsingX As Boolean

        oRightGlass = Nothing
        oUpGlass = Nothing
        oLeftGlass = Nothing

        oJoinery = GetJoineryTypeForPatternGothic(oGlass)

        If Not grilleEngine Is Nothing Then

            'work window by window that contains glass then work step by step below current step
            'check glass for all windows before starting on current window,

            For Each oCurWindow In grilleEngine.Windows

                If Not oCurWindow.Grillepattern Is Nothing Then
                    fFSWLeftBound = oCurWindow.StartX
                    fFSWRightBound = fFSWLeftBound + oCurWindow.Width

                    'now look for glass to the left of current glass in current step
                    For Each oCurGlass In oCurWindow.glass
                        ' The jump leaves oCurGlass on oGlass, so the stepped-bar pass is
                        ' skipped for oGlass's own window.
                        If oCurGlass Is oGlass Then
                            'finally done with this step
                            GoTo done
                        End If


                        For Each oExistBar In oCurWindow.Grillepattern.GrilleBars
                            bMatch = True
                            'For Gothic...matches crm criteria for grillebarlist
                            fIntX = oExistBar.DrawStartX + (oExistBar.DrawEndX - oExistBar.DrawStartX) / 2
                            ' The bar's midpoint must lie strictly inside this pane's DO.
                            If Not (fIntX > oCurGlass.DOStartX And fIntX < oCurGlass.DOStartX + oCurGlass.DOWidth) Then
                                bMatch = False
                            Else
                                fIntY = oExistBar.DrawStartY + (oExistBar.DrawEndY - oExistBar.DrawStartY) / 2
                                If Not (fIntY > oCurGlass.DOStartY And fIntY < oCurGlass.DOStartY + oCurGlass.DOHeight) Then
                                    bMatch = False
                                End If
                            End If


                            ' A bar counts as vertical when its start and end X match to two
                            ' decimals, or when it is a curved Gothic radial. Its start X must
                            ' also lie strictly inside oGlass's DO width.
                            If bMatch AndAlso (Math.Round(oExistBar.DrawStartX, 2) = Math.Round(oExistBar.DrawEndX, 2) Or oExistBar.GrilleBarType = GrilleBarTypes.Curved_Gothic_Radial) AndAlso oGlass.DOStartX < oExistBar.DrawStartX And oGlass.DOStartX + oGlass.DOWidth > oExistBar.DrawStartX Then
                                'then yi must be the right side of the horizontal plane
                                'ok, so we have a bar here, but is it the correct one???
                                'define the greatest glass block to left is a given horizontal
                                'and leftmost glass block from one horizontal to the next is a given vertical plane
                                Select Case oExistBar.GrilleBarType
                                    ' Z-meeting bars are skipped before any X is taken.
                                    ' Meeting-rail bars are dropped later, after the duplicate
                                    ' check.
                                    Case GrilleBarTypes.Radial_ZMeeting, GrilleBarTypes.Radial_ZMeetingRail
                                        Continue For
                                End Select
                                fIntX = oExistBar.DrawStartX
                                ' For a curved radial, the X is taken from the endpoint with
                                ' the lower Y value.
                                If oExistBar.GrilleBarType = GrilleBarTypes.Curved_Gothic_Radial Then
                                    If oExistBar.DrawEndY > oExistBar.DrawStartY Then
                                        fIntX = oExistBar.DrawStartX
                                    Else
                                        fIntX = oExistBar.DrawEndX
                                    End If
                                End If

                                bGlassAdded = CheckforDuplicate(oVGrilleBars, fIntX, "x")

                                If Not bGlassAdded Then
                                    Select Case oExistBar.GrilleBarType
                                        Case GrilleBarTypes.Radial_ZMeeting, GrilleBarTypes.Radial_MeetingRail, GrilleBarTypes.Radial_ZMeetingRail
                                            Continue For
                                        Case GrilleBarTypes.Curved_Gothic_Radial
                                            ' A curved radial is replaced by a straight bar at
                                            ' angle pi/2 through fIntX.
                                            oMyBar = GetGrilleBarRoutines.GetLineGrilleBar(fIntX, (oGlass.StartY + oGlass.Height) / 2, CType(Math.PI / 2.0, Single), _
                                                                            Grilleapp.BarThickness, oGlass, Nothing, Nothing, oJoinery)
                                            oVGrilleBars.Add(oMyBar)
                                        Case Else
                                            oVGrilleBars.Add(oExistBar)
                                    End Select
                                End If
                            End If
                        Next
                    Next
                End If
done:               If oCurGlass Is oGlass Then
                    Exit For
                End If
                'now get middle vertical part of stepper....find existing glass with divider between it and the current glass, and to left of the current glass
                If oCurWindow.glass.Count > 1 Then
                    'since only one theoretical opening per step, easy to assume left glass is the part of the stepper bar....maybe later could be refined
                    For iCount1 = 0 To oCurWindow.glass.Count - 1
                        For iCount2 = iCount1 + 1 To oCurWindow.glass.Count - 1
                            bNotAddCalc = False
                            ' A pair counts only when one pane's DO ends in X before the
                            ' other's begins. oLeftGlass is the one that ends first. Panes
                            ' that overlap in X are skipped.
                            If oCurWindow.glass.Item(iCount1).DOStartX + oCurWindow.glass.Item(iCount1).DOWidth < oCurWindow.glass.Item(iCount2).DOStartX Then
                                oLeftGlass = oCurWindow.glass.Item(iCount1)
                                oRightGlass1 = oCurWindow.glass.Item(iCount2)
                            ElseIf oCurWindow.glass.Item(iCount2).DOStartX + oCurWindow.glass.Item(iCount2).DOWidth < oCurWindow.glass.Item(iCount1).DOStartX Then
                                'must be other glass piece upglass with also contained in horizontal plane
                                oLeftGlass = oCurWindow.glass.Item(iCount2)
                                oRightGlass1 = oCurWindow.glass.Item(iCount1)
                            Else
                                bNotAddCalc = True
                            End If
                            'now make sure oLeftGlass and oUpGlass are in the same horizontal 'plane
                            If Not bNotAddCalc Then
                                'at the top left corner put the stepped grille bar.....now determine if there is a glass block between oLeft and oUp
                                'but first make sure current glass block, oLeftGlass, and oUpGlass are in displayed in the same horizontal plane
                                'then the current glass block between current glass and glass on the left
                                For iCount3 = 0 To glass.Count - 1
                                    If oLeftGlass.DOStartX + oLeftGlass.DOWidth < glass.Item(iCount3).DOStartX _
                                        And glass.Item(iCount3).DOStartX + glass.Item(iCount3).DOWidth < oRightGlass1.DOStartX Then
                                        bNotAddCalc = True
                                    End If
                                Next
                            End If
                            If Not bNotAddCalc Then
                                'now make sure oLeftGlass and oUpGlass are in the same horizontal 'plane
                                'and thus i Can find the center of the gap between the oLeft and oUp
                                'starty is easy...find center between bottom of glass block above and side glass block
                                fIntX = oLeftGlass.DOStartX + oLeftGlass.DOWidth + (oRightGlass1.DOStartX - (oLeftGlass.DOStartX + oLeftGlass.DOWidth)) / 2
                                ' The bar is kept only strictly inside oGlass's DO width.
                                If fIntX > oGlass.DOStartX And fIntX < oGlass.DOStartX + oGlass.DOWidth Then
                                    'now see if this curve already done
                                    bGlassAdded = False
                                    bGlassAdded = CheckforDuplicate(oVGrilleBars, fIntX, "x")

                                    If Not bGlassAdded Then
                                        'now can add stepped bar
                                        oMyBar = New WeltaRia.GrilleBar()
                                        oMyBar.DrawStartX = fIntX
                                        oMyBar.DrawEndX = fIntX
                                        oMyBar.GrilleBarType = ParadigmPlus.GrilleBarTypes.Radial_NoMeeting
                                        oVGrilleBars.Add(oMyBar)
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If
            Next


            ' This pass covers every window with no early stop. Each window is compared with
            ' the next one in list order, and iCount1 is the index of that next window.
            iCount1 = 1

            For Each oCurWindow In grilleEngine.Windows
                'and see if oCurWindow is in window array
                If iCount1 <= grilleEngine.Windows.Count - 1 Then
                    oNextWindow = grilleEngine.Windows.Item(iCount1)
                    'now check if adjacent window
                    If oCurWindow.GridPositions(0).Column + 1 = oNextWindow.GridPositions(0).Column Then
                        'end window width
                        fIntX = oCurWindow.StartX + oCurWindow.Width + (oNextWindow.StartX - oCurWindow.StartX - oCurWindow.Width) / 2
                        'start window height + (endwindowstarty - (start window starty + start window height))/2
                        ' this center point necessarily has something to do with either top of bar or bottom of bar
                        'since top start should always start at top of one window or bottom of another...just a matter which per window when in between
                        If oGlass.DOStartX < fIntX And oGlass.DOStartX + oGlass.DOWidth > fIntX Then

                            bGlassAdded = False
                            bGlassAdded = CheckforDuplicate(oVGrilleBars, fIntX, "x")

                            If Not bGlassAdded Then
                                oMyBar = New WeltaRia.GrilleBar()
                                oMyBar.DrawStartX = fIntX
                                oMyBar.DrawEndX = fIntX
                                oMyBar.GrilleBarType = GrilleBarTypes.Radial_NoMeeting
                                oVGrilleBars.Add(oMyBar)

                            End If
                        End If
                    End If
                End If
                iCount1 += 1
            Next
        End If



        ' Custom bars are applied last here too.
        oVGrilleBars = GetCustomPreviousBars(oGlass, oVGrilleBars, oJoinery)
        Return oVGrilleBars
    End Function
#End Region

#End Region

End Class
