' Builds one colon-separated hardware list for a window or door unit, choosing each part from the
' unit's type, hinging, sash size and question answers. ReturnVivanteHardwareString reads the
' answers and sizes once, then follows one of three paths: a casement and French-casement path; an
' entrance-door path; and, for an entrance door hinged S or SS, a short sill-prep path. Within a
' path, strWhichAssembly decides which blocks run. A request for "All" collects sash, panel and
' frame parts in one string, while a single assembly name gets only the blocks that match it.
' Every block appends to the same accumulator, strBEV, in block order, and that string is the
' return value.
Imports System.Math
Imports WeltaRia
Imports WeltaRia.DataAccessPK
Imports ZALDETIA.Common.DoorExtensions
Imports WeltaRia.CommonCSFunctions

Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Returns a flat string in which each item is five colon-joined fields: part number,
    ''' description, quantity, the description again and a trailing value taken from one of the
    ''' local Single variables. Items are joined with the same colon, so the string can only be read
    ''' back in groups of five, and any text added to an entry must not contain a colon. An empty
    ''' result means no block matched, for example a unit that is neither casement, French casement
    ''' nor entrance door.
    ''' </summary>
    Public Shared Function ReturnVivanteHardwareString(ByVal oCommon As AVSACommon, _
                                                       ByVal SourceWindow As Window, _
                                                       ByVal strWhichAssembly As String) As String

        ' Each append first adds a ':' only when strBEV is already non-empty, so the string never
        ' starts with a separator. Keep that guard on any new entry, or every later five-field
        ' group shifts by one.
        Dim strBEV As String = ""

        ' Unit Type decides whether hardware is listed at all. Most blocks need "Complete Unit",
        ' or "Sash Only" together with a second answer, and the door frame block also accepts
        ' "Frame Only". Every answer in this method is compared as an exact string, so a changed
        ' answer text silently turns its block off instead of failing.
        Dim strUnitToUse As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        ' The hinging code drives both the top-level split and many part choices. S and SS skip
        ' the casement and door hardware. L and R pick left- or right-hand keepers and strike
        ' plates. LR-L and LR-R pair with "Sash - Left" and "Sash - Right" to choose between the
        ' two French-casement sash blocks. AL and AR choose leaf blocks and frame parts on
        ' two-panel doors.
        Dim strHingeing As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        ' This answer is the handle-height choice. The Select Case blocks below match it against
        ' "Centered", the Medium text and the Low text, each with its own height thresholds. Any
        ' other value, including empty, matches no case, so no corner drive, drive rod or
        ' height-based rod count is added.
        Dim strWindowSplit As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Handle Height", True, "")
        ' Consulted only for "Sash Only" units. VB's And binds tighter than Or, so the sash tests
        ' read as Complete Unit, or Sash Only with Apply Hardware = "Yes".
        Dim strApplyHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Apply Hardware", True, "")
        ' Only the exact answer "High Velocity Hurricane Zone" switches the casement blocks to
        ' their restricted size envelopes. Every other answer, including empty, uses the normal
        ' size rules.
        Dim strReinforcementLevel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True, "")
        ' Read from the parent wrapping rather than the window itself. Only the value "Bronze" is
        ' tested, and it adds two sill end plugs in the door frame block and in the door prep
        ' path.
        Dim strDoorSill As String = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")

        ' Sash width and height come from the named custom calculations, and every size threshold
        ' in the casement path compares against them. In the entrance-door path both are replaced
        ' by the panel sub-unit size before any door threshold is checked.
        Dim dUnitWidth As Single = CustomValue("CalculateSashOSMWidth", Nothing, SourceWindow)
        Dim dUnitHeight As Single = CustomValue("CalculateSashOSMHeight", Nothing, SourceWindow)

        ' The casement test comes first in the If chain below, so a window reporting both casement
        ' and exterior door goes down the casement path only. Casement and French casement share
        ' the sash blocks and each has its own frame block.
        Dim bIsCasement As Boolean = CC_IsCasement(SourceWindow)
        Dim bIsFrenchCasement As Boolean = CC_IsFrenchCasement(SourceWindow)
        Dim bIsEntranceDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
        ' Stays 0 when there is no parent window set or the layout question is missing. Only the
        ' values 1 and 2 select door panel and frame lock hardware, so a door with any other count
        ' gets, at most, the bronze sill end plugs from the frame block. The float answer is
        ' converted to Integer on assignment.
        Dim iNumberOfPanelsWide As Integer = 0
        If Not SourceWindow.ParentWindowset Is Nothing Then
            If Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                iNumberOfPanelsWide = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        '//=============================
        '//Jamb
        Dim dJambToUse As Single = 2.21 '//Hardcoded for now

        ' Hinging S and SS are excluded here and handled only by the final ElseIf, which is
        ' limited to entrance doors. A casement hinged S or SS therefore returns an empty string.
        If strHingeing <> "S" And strHingeing <> "SS" Then
            ' Casement branch. The constants below are the trailing values written into each
            ' entry. Changing one changes every entry that uses it, across the sash and frame
            ' blocks of both casement kinds.
            If bIsCasement Or bIsFrenchCasement Then
                'Vivante Casement
                Dim dCornerTransmission As Single = 2.93
                Dim dGASlideWindow2LP As Single = 3.72
                Dim dGASlideDoorOS As Single = 8.25
                Dim dCornerTransmission2LP As Single = 8.54
                Dim dNarrowBrakeConnector As Single = 5.38
                Dim dWindowBrake400 As Single = 20.82
                Dim dWindowBrake600 As Single = 20.99
                Dim dWindowBrake800 As Single = 21.81
                Dim dWindowBrake1300 As Single = 22
                Dim dWindowBrakeFramePlate As Single = 2.13
                Dim dNeopreneShim As Single = 0.32
                Dim dEndCoverPlate As Single = 0.38
                Dim dBrakeKeeper As Single = 2.93
                Dim dDriveRod As Single = 22.71
                Dim dDoubleSashDriveRod As Single = 17.6
                Dim dSecondaryInterlockingRod As Single = 2.93
                Dim dInterlockingRodOS As Single = 5.02
                Dim dInterlockingRodOSLower As Single = 2.08
                Dim d500InterlockingRodPreCalculated As Single = 3.72
                ' Trailing value of every 3.5-inch hinge entry in all four casement sash blocks.
                Dim dHingeToUse As Single = 5.05

                ' When true, every casement block takes its ElseIf branch. That branch lists
                ' hardware only inside a fixed width and height envelope and adds nothing for that
                ' block outside it.
                Dim bIsHighVelocityZone As Boolean = False
                If strReinforcementLevel = "High Velocity Hurricane Zone" Then
                    bIsHighVelocityZone = True
                End If

                ' Sash block for a single-sash layout. Only strWhichAssembly is tested here, so a
                ' French casement asked for "Sash" or "All" also runs this block.
                If strWhichAssembly = "Sash" Or strWhichAssembly = "All" Then

                    ' Same Unit Type rule as the other sash blocks: Complete Unit, or Sash Only
                    ' with Apply Hardware = "Yes". A Frame Only unit gets no sash parts from this
                    ' block.
                    If strUnitToUse = "Complete Unit" Or strUnitToUse = "Sash Only" And strApplyHardware = "Yes" Then

                        ' Counts the 250mm lock-point interlocking rods (2824919) for this block.
                        ' The width test and the handle-height table raise it, and it is written
                        ' once, as the quantity of the block's last entry.
                        Dim dGSM As Single = 0

                        ' Normal path: the parts depend only on width and height, with no upper
                        ' size limit.
                        If Not bIsHighVelocityZone Then

                            ' The brake connector is chosen by width. From 11.5 to 18.155 it is
                            ' the narrow connector, above 18.155 the corner-drive connector, and
                            ' below 11.5 there is none. A 15-inch sash gets 5094774 and a 25-inch
                            ' sash gets 5164490.
                            If dUnitWidth >= 11.5 And dUnitWidth <= 18.155 Then
                                '5094774:Brake connector FB.GV.TO
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5094774:Brake connector FB.GV.TO:1:Narrow window brake connector:" + CStr(dNarrowBrakeConnector)
                            ElseIf dUnitWidth > 18.155 Then
                                '5164490:Brake connector corner drive E1.W.FB-GV
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5164490:Brake connector corner drive E1.W.FB-GV:1:Corner transmission brake connector 1 LP:" + CStr(dCornerTransmission2LP)
                            End If

                            ' The window brake size is picked from the widest band down, and the
                            ' first match wins. Traced: 40 gives the 1300 brake, 35 the 800, 25
                            ' the 600 and 20 the 400. 17 (above 16.843, not above 18.155) gives
                            ' the 600, 12 the 400, and under 11.5 there is no brake.
                            If dUnitWidth > 39.1875 Then
                                '5163450:Window brake FB-GVT 1300/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163450:Window brake FB-GVT 1300/16 SL:1:Window brake FB-GVT 1300/16 SL:" + CStr(dWindowBrake1300)
                            ElseIf dUnitWidth > 31.3125 Then
                                '5163430:Window brake FB-GVT 800/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163430:Window brake FB-GVT 800/16 SL:1:Window brake FB-GVT 800/16 SL:" + CStr(dWindowBrake800)
                            ElseIf dUnitWidth > 22.093 Then
                                '5164290:Window brake FB-GVT 600/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5164290:Window brake FB-GVT 600/16 SL:1:Window brake FB-GVT 600/16 SL:" + CStr(dWindowBrake600)
                            ElseIf dUnitWidth > 18.155 Then
                                '5163740:Window brake FB-GVT 400/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163740:Window brake FB-GVT 400/16 SL:1:Window brake FB-GVT 400/16 SL:" + CStr(dWindowBrake400)
                            ElseIf dUnitWidth > 16.843 Then
                                '5164290:Window brake FB-GVT 600/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5164290:Window brake FB-GVT 600/16 SL:1:Window brake FB-GVT 600/16 SL:" + CStr(dWindowBrake600)
                            ElseIf dUnitWidth >= 11.5 Then
                                '5163740:Window brake FB-GVT 400/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163740:Window brake FB-GVT 400/16 SL:1:Window brake FB-GVT 400/16 SL:" + CStr(dWindowBrake400)
                            End If

                            ' Two shims and one end cover plate go with every sash at least 11.5
                            ' inches wide, the same floor as the brake list above.
                            If dUnitWidth >= 11.5 Then
                                '1376N45:Neoprene shipping shim
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "1376N45:Neoprene shipping shim:2:Neoprene shipping shim:" + CStr(dNeopreneShim)
                                '1793209:End cover plate ER-A SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "1793209:End cover plate ER-A SL:1:End cover plate:" + CStr(dEndCoverPlate)
                            End If
                            ' Sashes wider than 30.90625 take one 500mm rod. From 21 up to
                            ' 30.90625 a 250mm rod is counted in dGSM instead, and under 21
                            ' neither is added, so a 25-inch sash starts the height table with
                            ' dGSM = 1.
                            If dUnitWidth > 30.90625 Then
                                '2824986:Interlocking rod MK 500-1
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "2824986:Interlocking rod MK 500-1:1:500mm extension with lock point:" + CStr(d500InterlockingRodPreCalculated)
                            ElseIf dUnitWidth >= 21 Then
                                dGSM += 1
                            End If

                            ' The first handle-height pass picks the corner drive. Centered needs
                            ' at least 56.453 and Medium at least 56.551, while Low needs only
                            ' 46.63. Medium lists corner drive E11 with the dGASlideWindow2LP
                            ' value; the other two list E1 with dCornerTransmission.
                            Select Case strWindowSplit
                                Case "Centered"
                                    If dUnitHeight >= 56.453 Then
                                        '5167250:Corner drive E1
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167250:Corner drive E1:1:Corner transmission 1 LP:" + CStr(dCornerTransmission)
                                    End If
                                Case "Medium - 28 5/16"" From Bottom of Sash"
                                    If dUnitHeight >= 56.551 Then
                                        '5167150:Corner drive E11.W
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167150:Corner drive E11:1:Corner transmission 2 LP:" + CStr(dGASlideWindow2LP)
                                    End If
                                Case "Low - 18 1/2"" From Bottom of Sash"
                                    If dUnitHeight >= 46.63 Then
                                        '5167250:Corner drive E1
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167250:Corner drive E1:1:Corner transmission 1 LP:" + CStr(dCornerTransmission)
                                    End If
                            End Select
                            '*************************************************************************
                            Select Case strWindowSplit
                                ' The second pass on the same answer adds the drive rod at the
                                ' same height floor as the corner drive, then raises dGSM from a
                                ' height table. Centered adds 2 from 56.453 and 4 above 76.292, so
                                ' a 70-inch sash adds 2 and an 80-inch sash adds 4.
                                Case "Centered"
                                    If dUnitHeight >= 56.453 Then
                                        '5167180:Drive rod GAM.1400.W.D40
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167180:Drive rod GAM.1400-2.D40:1:40mm gear:" + CStr(dDriveRod)
                                    End If
                                    If dUnitHeight > 76.292 Then
                                        dGSM += 4
                                    ElseIf dUnitHeight >= 56.453 Then
                                        dGSM += 2
                                    End If
                                Case "Medium - 28 5/16"" From Bottom of Sash"
                                    If dUnitHeight >= 56.551 Then
                                        '5167180:Drive rod GAM.1400.W.D40
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167180:Drive rod GAM.1400-2.D40:1:40mm gear:" + CStr(dDriveRod)
                                    End If
                                    ' Medium steps one rod per band: 1 from 56.551, 2 above 66.473
                                    ' and 3 above 76.295, checked from the top band down. A
                                    ' 70-inch sash adds 2.
                                    If dUnitHeight > 76.295 Then
                                        dGSM += 3
                                    ElseIf dUnitHeight > 66.473 Then
                                        dGSM += 2
                                    ElseIf dUnitHeight >= 56.551 Then
                                        dGSM += 1
                                    End If
                                Case "Low - 18 1/2"" From Bottom of Sash"
                                    If dUnitHeight >= 46.63 Then
                                        '5167180:Drive rod GAM.1400.W.D40
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167180:Drive rod GAM.1400-2.D40:1:40mm gear:" + CStr(dDriveRod)
                                    End If
                                    ' Low has four bands because its floor is 46.63. A 50-inch
                                    ' sash adds 1, 60 adds 2, 70 adds 3 and 80 adds 4, checked
                                    ' from the tallest band down.
                                    If dUnitHeight > 76.197 Then
                                        dGSM += 4
                                    ElseIf dUnitHeight > 66.375 Then
                                        dGSM += 3
                                    ElseIf dUnitHeight > 56.551 Then
                                        dGSM += 2
                                    ElseIf dUnitHeight >= 46.63 Then
                                        dGSM += 1
                                    End If
                            End Select
                            '*************************************************************************
                            Dim dHingeQty As Single = 0

                            ' The hinge count depends on shape. Listed non-rectangular shapes use
                            ' a shape-specific height. A shape that is none of the listed ones
                            ' falls to the inner Else and uses the same sash-height rule as a
                            ' rectangle.
                            If SourceWindow.Shape <> WindowTypes.Rectangle Then
                                '5094530:3.5" x 3.5" Brass BB Hinge US10B
                                Dim dShapedWindowSashHeight As Single = 0
                                If SourceWindow.Shape = WindowTypes.OneSideRound Then
                                    Dim dFrameShortSide2 As Single = SourceWindow.Dimensions("Frame Short Side").Value
                                    ' One-side-round sash height is the frame short side less 1.5.
                                    ' At 55 or more it takes 4 hinges, at 38 or more 3, and
                                    ' otherwise 2, so a 45-inch short side gives 43.5 and 3
                                    ' hinges.
                                    dShapedWindowSashHeight = dFrameShortSide2 - 1.5
                                    If dShapedWindowSashHeight >= 55 Then
                                        dHingeQty = 4
                                    ElseIf dShapedWindowSashHeight >= 38 Then
                                        dHingeQty = 3
                                    Else
                                        dHingeQty = 2
                                    End If

                                ElseIf SourceWindow.Shape = WindowTypes.TwoSidesRound Then
                                    Dim dFrameShortSide3 As Single = SourceWindow.Dimensions("Frame Short Side").Value
                                    dShapedWindowSashHeight = dFrameShortSide3 - 1.5
                                    Dim strFacing As String = ""
                                    ' Facing is reduced to L, R or empty. Any other facing leaves
                                    ' it empty, which never equals the hinging code, so the
                                    ' whole-height rule below is used.
                                    If SourceWindow.Facing = FacingTypes.Left Then
                                        strFacing = "L"
                                    ElseIf SourceWindow.Facing = FacingTypes.Right Then
                                        strFacing = "R"
                                    End If
                                    ' And binds tighter than Or, so this reads as hinging and
                                    ' facing both L, or both R. In that case the frame short side
                                    ' less 1.5 sets the count, with the same 55 and 38 steps as
                                    ' one-side-round; any other pairing uses the whole window
                                    ' height.
                                    If strHingeing = "L" And strFacing = "L" Or strHingeing = "R" And strFacing = "R" Then
                                        If dShapedWindowSashHeight >= 55 Then
                                            dHingeQty = 4
                                        ElseIf dShapedWindowSashHeight >= 38 Then
                                            dHingeQty = 3
                                        Else
                                            dHingeQty = 2
                                        End If
                                    Else
                                        ' This hinge height is the whole window height less
                                        ' 3.03125, and its top band starts above 65, not at 55. A
                                        ' 70-inch window gives 66.96875 and 4 hinges; a 60-inch
                                        ' window gives 56.96875 and 3.
                                        Dim dYesOneSideRoundedHingeHeight As Single = SourceWindow.Height - 3.03125
                                        If dYesOneSideRoundedHingeHeight > 65 Then
                                            dHingeQty = 4
                                        ElseIf dYesOneSideRoundedHingeHeight >= 38 Then
                                            dHingeQty = 3
                                        Else
                                            dHingeQty = 2
                                        End If
                                    End If
                                ElseIf SourceWindow.Shape = WindowTypes.Arched Then

                                    Dim dArchFrameRadius As Single = SourceWindow.Dimensions("Frame Radius").Value - 1.5
                                    Dim dBottomY As Single = 0
                                    Dim dBottomX As Single = dUnitWidth / 2 * (dUnitWidth / 2)
                                    Dim dRadicand As Single = 0
                                    Dim dTopX As Single = dArchFrameRadius * dArchFrameRadius
                                    dRadicand = dTopX - dBottomX

                                    dBottomY = Sqrt(dRadicand)
                                    dShapedWindowSashHeight = dUnitHeight - dArchFrameRadius + dBottomY

                                Else
                                    If dUnitHeight > 65 Then
                                        dHingeQty = 4
                                    ElseIf dUnitHeight >= 38 Then
                                        dHingeQty = 3
                                    Else
                                        dHingeQty = 2
                                    End If
                                End If

                            Else
                                ' Rectangle: a sash height above 65 takes 4 hinges, 38 to 65 takes
                                ' 3, and below 38 takes 2. A 60-inch sash gets 3 and a 30-inch
                                ' sash 2.
                                If dUnitHeight > 65 Then
                                    dHingeQty = 4
                                ElseIf dUnitHeight >= 38 Then
                                    dHingeQty = 3
                                Else
                                    dHingeQty = 2
                                End If
                            End If

                            ' The entry carries the hinge count computed above as its quantity and
                            ' dHingeToUse as its value; it is written only when that count is
                            ' above 0.
                            If dHingeQty > 0 Then
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5094530:3.5"" x 3.5"" Brass BB Hinge US10B:" + CStr(dHingeQty) + ":3.5"" x 3.5"" Brass BB Hinge US10B:" + CStr(dHingeToUse)
                            End If

                            ' The 250mm rod entry is appended unconditionally at the end of the
                            ' block, with whatever dGSM reached, including 0. Worked: a
                            ' 25-inch-wide, 70-inch-tall Centered sash gives 1 from width plus 2
                            ' from height, so quantity 3.
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "2824919:Interlocking rod MK 250-1:" + CStr(dGSM) + ":250mm extension with lock point:" + CStr(dSecondaryInterlockingRod)
                        ElseIf dUnitWidth >= 18.156 And dUnitWidth <= 40.8125 And dUnitHeight <= 81 Then
                            '5164490:Brake connector corner drive E1.W.FB-GV
                            If strBEV <> "" Then strBEV += ":"
                            ' High-velocity branch. It is reached only when the zone answer
                            ' matched and the sash is 18.156 to 40.8125 wide and at most 81 tall;
                            ' outside that envelope the block adds nothing. Inside it, the
                            ' corner-drive connector, the shims and the end plate are always
                            ' listed, and there is no narrow-connector case.
                            strBEV += "5164490:Brake connector corner drive E1.W.FB-GV:1:Corner transmission brake connector 1 LP:" + CStr(dCornerTransmission2LP)

                            ' Same brake bands as the normal path, from the widest down, but the
                            ' floor is 18.15625, so the extra 600-brake band between 16.843 and
                            ' 18.155 does not exist here.
                            If dUnitWidth > 39.1875 Then
                                '5163450:Window brake FB-GVT 1300/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163450:Window brake FB-GVT 1300/16 SL:1:Window brake FB-GVT 1300/16 SL:" + CStr(dWindowBrake1300)
                            ElseIf dUnitWidth > 31.3125 Then
                                '5163430:Window brake FB-GVT 800/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163430:Window brake FB-GVT 800/16 SL:1:Window brake FB-GVT 800/16 SL:" + CStr(dWindowBrake800)
                            ElseIf dUnitWidth > 22.093 Then
                                '5164290:Window brake FB-GVT 600/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5164290:Window brake FB-GVT 600/16 SL:1:Window brake FB-GVT 600/16 SL:" + CStr(dWindowBrake600)
                            ElseIf dUnitWidth >= 18.15625 Then
                                '5163740:Window brake FB-GVT 400/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163740:Window brake FB-GVT 400/16 SL:1:Window brake FB-GVT 400/16 SL:" + CStr(dWindowBrake400)
                            End If

                            ' Within the envelope the shims and end plate need no separate width
                            ' test, because the envelope floor already exceeds the 11.5 used in
                            ' the normal path.
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "1376N45:Neoprene shipping shim:2:Neoprene shipping shim:" + CStr(dNeopreneShim)

                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "1793209:End cover plate ER-A SL:1:End cover plate:" + CStr(dEndCoverPlate)

                            ' The 500mm rod and counted 250mm rod use the same width split as the
                            ' normal path, so dGSM starts at 1 for widths from 21 to 30.90625.
                            If dUnitWidth > 30.90625 Then
                                '2824986:Interlocking rod MK 500-1
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "2824986:Interlocking rod MK 500-1:1:500mm extension with lock point:" + CStr(d500InterlockingRodPreCalculated)
                            ElseIf dUnitWidth >= 21 Then
                                dGSM += 1
                            End If
                            ' The handle-height tables below repeat those of the normal path. A
                            ' threshold change there must be made here too, and in the other sash
                            ' blocks, to keep the zones in step.
                            Select Case strWindowSplit
                                Case "Centered"
                                    If dUnitHeight >= 56.453 Then
                                        '5167250:Corner drive E1
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167250:Corner drive E1:1:Corner transmission 1 LP:" + CStr(dCornerTransmission)
                                    End If
                                Case "Medium - 28 5/16"" From Bottom of Sash"
                                    If dUnitHeight >= 56.551 Then
                                        '5167150:Corner drive E11.W
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167150:Corner drive E11:1:Corner transmission 2 LP:" + CStr(dGASlideWindow2LP)
                                    End If
                                Case "Low - 18 1/2"" From Bottom of Sash"
                                    If dUnitHeight >= 46.63 Then
                                        '5167250:Corner drive E1
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167250:Corner drive E1:1:Corner transmission 1 LP:" + CStr(dCornerTransmission)
                                    End If
                            End Select
                            '*************************************************************************
                            Select Case strWindowSplit
                                Case "Centered"
                                    If dUnitHeight >= 56.453 Then
                                        '5167180:Drive rod GAM.1400.W.D40
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167180:Drive rod GAM.1400-2.D40:1:40mm gear:" + CStr(dDriveRod)
                                    End If
                                    ' With Centered and a height of 80 this adds 4, so a 25-inch
                                    ' sash ends with dGSM = 5.
                                    If dUnitHeight > 76.292 Then
                                        dGSM += 4
                                    ElseIf dUnitHeight >= 56.453 Then
                                        dGSM += 2
                                    End If
                                Case "Medium - 28 5/16"" From Bottom of Sash"
                                    If dUnitHeight >= 56.551 Then
                                        '5167180:Drive rod GAM.1400.W.D40
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167180:Drive rod GAM.1400-2.D40:1:40mm gear:" + CStr(dDriveRod)
                                    End If
                                    If dUnitHeight > 76.295 Then
                                        dGSM += 3
                                    ElseIf dUnitHeight > 66.473 Then
                                        dGSM += 2
                                    ElseIf dUnitHeight >= 56.551 Then
                                        dGSM += 1
                                    End If
                                Case "Low - 18 1/2"" From Bottom of Sash"
                                    If dUnitHeight >= 46.63 Then
                                        '5167180:Drive rod GAM.1400.W.D40
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167180:Drive rod GAM.1400-2.D40:1:40mm gear:" + CStr(dDriveRod)
                                    End If
                                    If dUnitHeight > 76.197 Then
                                        dGSM += 4
                                    ElseIf dUnitHeight > 66.375 Then
                                        dGSM += 3
                                    ElseIf dUnitHeight > 56.551 Then
                                        dGSM += 2
                                    ElseIf dUnitHeight >= 46.63 Then
                                        dGSM += 1
                                    End If
                            End Select
                            '*************************************************************************
                            Dim dHingeQty As Single = 0

                            ' The hinge count is worked out exactly as in the normal path; only
                            ' the parts listed before it differ between the two branches.
                            If SourceWindow.Shape <> WindowTypes.Rectangle Then
                                '5094530:3.5" x 3.5" Brass BB Hinge US10B
                                Dim dShapedWindowSashHeight As Single = 0
                                If SourceWindow.Shape = WindowTypes.OneSideRound Then
                                    Dim dFrameShortSide2 As Single = SourceWindow.Dimensions("Frame Short Side").Value
                                    dShapedWindowSashHeight = dFrameShortSide2 - 1.5
                                    If dShapedWindowSashHeight >= 55 Then
                                        dHingeQty = 4
                                    ElseIf dShapedWindowSashHeight >= 38 Then
                                        dHingeQty = 3
                                    Else
                                        dHingeQty = 2
                                    End If

                                ElseIf SourceWindow.Shape = WindowTypes.TwoSidesRound Then
                                    Dim dFrameShortSide3 As Single = SourceWindow.Dimensions("Frame Short Side").Value
                                    dShapedWindowSashHeight = dFrameShortSide3 - 1.5
                                    Dim strFacing As String = ""
                                    If SourceWindow.Facing = FacingTypes.Left Then
                                        strFacing = "L"
                                    ElseIf SourceWindow.Facing = FacingTypes.Right Then
                                        strFacing = "R"
                                    End If
                                    If strHingeing = "L" And strFacing = "L" Or strHingeing = "R" And strFacing = "R" Then
                                        If dShapedWindowSashHeight >= 55 Then
                                            dHingeQty = 4
                                        ElseIf dShapedWindowSashHeight >= 38 Then
                                            dHingeQty = 3
                                        Else
                                            dHingeQty = 2
                                        End If
                                    Else
                                        Dim dYesOneSideRoundedHingeHeight As Single = SourceWindow.Height - 3.03125
                                        If dYesOneSideRoundedHingeHeight > 65 Then
                                            dHingeQty = 4
                                        ElseIf dYesOneSideRoundedHingeHeight >= 38 Then
                                            dHingeQty = 3
                                        Else
                                            dHingeQty = 2
                                        End If
                                    End If
                                ElseIf SourceWindow.Shape = WindowTypes.Arched Then

                                    Dim dArchFrameRadius As Single = SourceWindow.Dimensions("Frame Radius").Value - 1.5
                                    Dim dBottomY As Single = 0
                                    Dim dBottomX As Single = dUnitWidth / 2 * (dUnitWidth / 2)
                                    Dim dRadicand As Single = 0
                                    Dim dTopX As Single = dArchFrameRadius * dArchFrameRadius
                                    dRadicand = dTopX - dBottomX

                                    dBottomY = Sqrt(dRadicand)
                                    dShapedWindowSashHeight = dUnitHeight - dArchFrameRadius + dBottomY

                                Else
                                    If dUnitHeight > 65 Then
                                        dHingeQty = 4
                                    ElseIf dUnitHeight >= 38 Then
                                        dHingeQty = 3
                                    Else
                                        dHingeQty = 2
                                    End If
                                End If

                            Else
                                If dUnitHeight > 65 Then
                                    dHingeQty = 4
                                ElseIf dUnitHeight >= 38 Then
                                    dHingeQty = 3
                                Else
                                    dHingeQty = 2
                                End If
                            End If

                            If dHingeQty > 0 Then
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5094530:3.5"" x 3.5"" Brass BB Hinge US10B:" + CStr(dHingeQty) + ":3.5"" x 3.5"" Brass BB Hinge US10B:" + CStr(dHingeToUse)
                            End If

                            ' As in the normal path, the rod entry is written even when dGSM is 0.
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "2824919:Interlocking rod MK 250-1:" + CStr(dGSM) + ":250mm extension with lock point:" + CStr(dSecondaryInterlockingRod)
                        End If
                    End If
                End If

                ' Frame block for single casements only; French casements use their own frame
                ' block further down. It lists the brake frame plate and builds one keeper count
                ' from width and handle height.
                If bIsCasement And (strWhichAssembly = "Frame" Or strWhichAssembly = "All") Then
                    ' Number of security keepers. It is built from width and height and written
                    ' once, as the quantity of the hand-specific keeper entry.
                    Dim dFrameAssemblyQTY As Single = 0
                    If Not bIsHighVelocityZone Then
                        ' From 11.5 inches wide the frame plate is added and the keeper count
                        ' starts at 2, with 1 more at 21 or wider. Below 11.5 the count starts at
                        ' 0, but the height table still adds to it.
                        If dUnitWidth >= 11.5 Then
                            '5164350:Frame plate RP FB SL
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "5164350:Frame plate RP FB SL:1:Frame plate for window brake:" + CStr(dWindowBrakeFramePlate)

                            dFrameAssemblyQTY += 2
                            If dUnitWidth >= 21 Then
                                dFrameAssemblyQTY += 1
                            End If
                        End If
                        ' Height table for keepers. Centered adds 4 from 56.453 and 2 more above
                        ' 76.292. Medium adds 4, then 1 above 66.473 and 1 above 76.295. Low adds
                        ' 3, then 1 each above 56.551, 66.375 and 76.197. Worked: width 25,
                        ' Centered, height 80 gives 2 + 1 + 4 + 2 = 9 keepers.
                        Select Case strWindowSplit
                            Case "Centered"
                                If dUnitHeight >= 56.453 Then
                                    dFrameAssemblyQTY += 4
                                    If dUnitHeight > 76.292 Then
                                        dFrameAssemblyQTY += 2
                                    End If
                                End If
                            Case "Medium - 28 5/16"" From Bottom of Sash"
                                If dUnitHeight >= 56.551 Then
                                    dFrameAssemblyQTY += 4
                                    If dUnitHeight > 66.473 Then
                                        dFrameAssemblyQTY += 1
                                        If dUnitHeight > 76.295 Then
                                            dFrameAssemblyQTY += 1
                                        End If
                                    End If
                                End If
                            Case "Low - 18 1/2"" From Bottom of Sash"
                                ' Low split traced: a 50-inch sash adds 3, 60 adds 4, 70 adds 5
                                ' and 80 adds 6.
                                If dUnitHeight >= 46.63 Then
                                    dFrameAssemblyQTY += 3
                                    If dUnitHeight > 56.551 Then
                                        dFrameAssemblyQTY += 1
                                        If dUnitHeight > 66.375 Then
                                            dFrameAssemblyQTY += 1
                                            If dUnitHeight > 76.197 Then
                                                dFrameAssemblyQTY += 1
                                            End If
                                        End If
                                    End If
                                End If
                        End Select

                        ' The keeper hand follows the hinging code. Any code other than L or R,
                        ' such as LR-L or LR-R, adds no keeper even though the count was built.
                        If strHingeing = "L" Then
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "4928313:Security Keep SBK.H.9-18 LS:" + CStr(dFrameAssemblyQTY) + ":Left hand security keeper:" + CStr(dBrakeKeeper)
                        ElseIf strHingeing = "R" Then
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "4928311:Security Keep SBK.H.9-18 RS:" + CStr(dFrameAssemblyQTY) + ":Right hand security keeper:" + CStr(dBrakeKeeper)
                        End If
                    ElseIf dUnitWidth >= 18.15 And dUnitWidth <= 40.8125 And dUnitHeight <= 81 Then
                        '5164350:Frame plate RP FB SL
                        If strBEV <> "" Then strBEV += ":"
                        ' High-velocity frame. The width floor here is 18.15, slightly below the
                        ' 18.156 of the matching sash block. Inside the envelope the plate and 2
                        ' keepers are always included, plus 1 from 21 inches.
                        strBEV += "5164350:Frame plate RP FB SL:1:Frame plate for window brake:" + CStr(dWindowBrakeFramePlate)

                        dFrameAssemblyQTY += 2
                        If dUnitWidth >= 21 Then
                            dFrameAssemblyQTY += 1
                        End If
                        ' Same height table as the normal frame path, so a 25-inch, 70-inch Medium
                        ' unit reaches 2 + 1 + 4 + 1 = 8 keepers.
                        Select Case strWindowSplit
                            Case "Centered"
                                If dUnitHeight >= 56.453 Then
                                    dFrameAssemblyQTY += 4
                                    If dUnitHeight > 76.292 Then
                                        dFrameAssemblyQTY += 2
                                    End If
                                End If
                            Case "Medium - 28 5/16"" From Bottom of Sash"
                                If dUnitHeight >= 56.551 Then
                                    dFrameAssemblyQTY += 4
                                    If dUnitHeight > 66.473 Then
                                        dFrameAssemblyQTY += 1
                                        If dUnitHeight > 76.295 Then
                                            dFrameAssemblyQTY += 1
                                        End If
                                    End If
                                End If
                            Case "Low - 18 1/2"" From Bottom of Sash"
                                If dUnitHeight >= 46.63 Then
                                    dFrameAssemblyQTY += 3
                                    If dUnitHeight > 56.551 Then
                                        dFrameAssemblyQTY += 1
                                        If dUnitHeight > 66.375 Then
                                            dFrameAssemblyQTY += 1
                                            If dUnitHeight > 76.197 Then
                                                dFrameAssemblyQTY += 1
                                            End If
                                        End If
                                    End If
                                End If
                        End Select

                        ' Keepers are again limited to L or R hinging, with dBrakeKeeper as the
                        ' trailing value for both hands.
                        If strHingeing = "L" Then
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "4928313:Security Keep SBK.H.9-18 LS:" + CStr(dFrameAssemblyQTY) + ":Left hand security keeper:" + CStr(dBrakeKeeper)
                        ElseIf strHingeing = "R" Then
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "4928311:Security Keep SBK.H.9-18 RS:" + CStr(dFrameAssemblyQTY) + ":Right hand security keeper:" + CStr(dBrakeKeeper)
                        End If
                    End If
                End If

                ' Left/right sash block. And binds tighter than Or, so it runs for Sash - Left
                ' with LR-L, Sash - Right with LR-R, or All with any hinging. No casement kind is
                ' tested, so a single casement asked for All passes this test as well.
                If strWhichAssembly = "Sash - Left" And strHingeing = "LR-L" Or strWhichAssembly = "Sash - Right" And strHingeing = "LR-R" Or strWhichAssembly = "All" Then

                    ' Same Unit Type and Apply Hardware gate as the first sash block.
                    If strUnitToUse = "Complete Unit" Or strUnitToUse = "Sash Only" And strApplyHardware = "Yes" Then

                        ' Rod counter for this block only. It restarts at 0 and shares nothing
                        ' with the first sash block's counter.
                        Dim dGSM As Single = 0

                        If Not bIsHighVelocityZone Then
                            '5164490:Brake connector corner drive E1.W.FB-GV
                            If dUnitWidth >= 18.15625 Then
                                ' From 18.15625 inches the corner-drive connector is listed. This
                                ' block has no narrow connector, so narrower sashes get none.
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5164490:Brake connector corner drive E1.W.FB-GV:1:Corner transmission brake connector 1 LP:" + CStr(dCornerTransmission2LP)
                            End If

                            ' The brake bands top out at the 800 brake: above 31.3125 the 800,
                            ' above 22.093 the 600, and from 18.15625 the 400. A 40-inch sash gets
                            ' the 800 here, where the first sash block gives the 1300.
                            If dUnitWidth > 31.3125 Then
                                '5163430:Window brake FB-GVT 800/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163430:Window brake FB-GVT 800/16 SL:1:Window brake FB-GVT 800/16 SL:" + CStr(dWindowBrake800)
                            ElseIf dUnitWidth > 22.093 Then
                                '5164290:Window brake FB-GVT 600/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5164290:Window brake FB-GVT 600/16 SL:1:Window brake FB-GVT 600/16 SL:" + CStr(dWindowBrake600)
                            ElseIf dUnitWidth >= 18.15625 Then
                                '5163740:Window brake FB-GVT 400/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163740:Window brake FB-GVT 400/16 SL:1:Window brake FB-GVT 400/16 SL:" + CStr(dWindowBrake400)
                            End If
                            ' Shims and end plate use 18.156 as their floor, just above the
                            ' 18.15625 connector floor, so a sash between those two widths gets a
                            ' connector and brake without them.
                            If dUnitWidth >= 18.156 Then
                                '1376N45:Neoprene shipping shim
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "1376N45:Neoprene shipping shim:2:Neoprene shipping shim:" + CStr(dNeopreneShim)

                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "1793209:End cover plate ER-A SL:1:End cover plate:" + CStr(dEndCoverPlate)
                            End If
                            ' The 500mm rod goes above 31.313; from 22.094 up to that, one 250mm
                            ' rod is counted instead. These bounds differ from the first sash
                            ' block's 30.90625 and 21.
                            If dUnitWidth > 31.313 Then
                                '2824986:Interlocking rod MK 500-1
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "2824986:Interlocking rod MK 500-1:1:500mm extension with lock point:" + CStr(d500InterlockingRodPreCalculated)
                            ElseIf dUnitWidth >= 22.094 Then
                                dGSM += 1
                            End If

                            ' Corner drive and drive rod tables are the same as in the first sash
                            ' block, including Medium's use of corner drive E11.
                            Select Case strWindowSplit
                                Case "Centered"
                                    If dUnitHeight >= 56.453 Then
                                        '5167250:Corner drive E1
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167250:Corner drive E1:1:Corner transmission 1 LP:" + CStr(dCornerTransmission)
                                    End If
                                Case "Medium - 28 5/16"" From Bottom of Sash"
                                    If dUnitHeight >= 56.551 Then
                                        '5167150:Corner drive E11.W
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167150:Corner drive E11:1:Corner transmission 2 LP:" + CStr(dGASlideWindow2LP)
                                    End If
                                Case "Low - 18 1/2"" From Bottom of Sash"
                                    If dUnitHeight >= 46.63 Then
                                        '5167250:Corner drive E1
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167250:Corner drive E1:1:Corner transmission 1 LP:" + CStr(dCornerTransmission)
                                    End If
                            End Select
                            '*************************************************************************
                            Select Case strWindowSplit
                                ' dGSM height steps match the first sash block: Centered 2 or 4,
                                ' Medium 1 to 3, Low 1 to 4.
                                Case "Centered"
                                    If dUnitHeight >= 56.453 Then
                                        '5167180:Drive rod GAM.1400.W.D40
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167180:Drive rod GAM.1400-2.D40:1:40mm gear:" + CStr(dDriveRod)
                                    End If
                                    If dUnitHeight > 76.292 Then
                                        dGSM += 4
                                    ElseIf dUnitHeight >= 56.453 Then
                                        dGSM += 2
                                    End If
                                Case "Medium - 28 5/16"" From Bottom of Sash"
                                    If dUnitHeight >= 56.551 Then
                                        '5167180:Drive rod GAM.1400.W.D40
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167180:Drive rod GAM.1400-2.D40:1:40mm gear:" + CStr(dDriveRod)
                                    End If
                                    If dUnitHeight > 76.295 Then
                                        dGSM += 3
                                    ElseIf dUnitHeight > 66.473 Then
                                        dGSM += 2
                                    ElseIf dUnitHeight >= 56.551 Then
                                        dGSM += 1
                                    End If
                                Case "Low - 18 1/2"" From Bottom of Sash"
                                    If dUnitHeight >= 46.63 Then
                                        '5167180:Drive rod GAM.1400.W.D40
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167180:Drive rod GAM.1400-2.D40:1:40mm gear:" + CStr(dDriveRod)
                                    End If
                                    If dUnitHeight > 76.197 Then
                                        dGSM += 4
                                    ElseIf dUnitHeight > 66.375 Then
                                        dGSM += 3
                                    ElseIf dUnitHeight > 56.551 Then
                                        dGSM += 2
                                    ElseIf dUnitHeight >= 46.63 Then
                                        dGSM += 1
                                    End If
                            End Select
                            '*************************************************************************
                            Dim dHingeQty As Single = 0

                            ' The hinge count here has no two-sides-round case, so such a window
                            ' falls to the inner Else and uses the sash-height rule.
                            If SourceWindow.Shape <> WindowTypes.Rectangle Then
                                '5094530:3.5" x 3.5" Brass BB Hinge US10B
                                Dim dShapedWindowSashHeight As Single = 0
                                ' One-side-round uses the frame short side less 1.5 with the 55
                                ' and 38 steps, as in the first sash block.
                                If SourceWindow.Shape = WindowTypes.OneSideRound Then
                                    Dim dFrameShortSide2 As Single = SourceWindow.Dimensions("Frame Short Side").Value
                                    dShapedWindowSashHeight = dFrameShortSide2 - 1.5
                                    If dShapedWindowSashHeight >= 55 Then
                                        dHingeQty = 4
                                    ElseIf dShapedWindowSashHeight >= 38 Then
                                        dHingeQty = 3
                                    Else
                                        dHingeQty = 2
                                    End If

                                ElseIf SourceWindow.Shape = WindowTypes.Arched Then

                                    Dim dArchFrameRadius As Single = SourceWindow.Dimensions("Frame Radius").Value - 1.5
                                    Dim dBottomY As Single = 0
                                    Dim dBottomX As Single = (SourceWindow.Width - 3) / 2 * ((SourceWindow.Width - 3) / 2)
                                    Dim dRadicand As Single = 0
                                    Dim dTopX As Single = dArchFrameRadius * dArchFrameRadius
                                    dRadicand = dTopX - dBottomX

                                    dBottomY = Sqrt(dRadicand)
                                    dShapedWindowSashHeight = SourceWindow.Height - 3 - dArchFrameRadius + dBottomY

                                Else
                                    ' Shapes other than one-side-round and arched use the
                                    ' rectangle rule: above 65 gives 4, from 38 gives 3, otherwise
                                    ' 2.
                                    If dUnitHeight > 65 Then
                                        dHingeQty = 4
                                    ElseIf dUnitHeight >= 38 Then
                                        dHingeQty = 3
                                    Else
                                        dHingeQty = 2
                                    End If
                                End If

                            Else
                                If dUnitHeight > 65 Then
                                    dHingeQty = 4
                                ElseIf dUnitHeight >= 38 Then
                                    dHingeQty = 3
                                Else
                                    dHingeQty = 2
                                End If
                            End If

                            ' The hinge entry uses dHingeToUse as its value, as in every casement
                            ' sash block.
                            If dHingeQty > 0 Then
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5094530:3.5"" x 3.5"" Brass BB Hinge US10B:" + CStr(dHingeQty) + ":3.5"" x 3.5"" Brass BB Hinge US10B:" + CStr(dHingeToUse)
                            End If

                            ' The closing rod entry is always written with this block's own dGSM.
                            ' For example, a 28-inch sash with Low split and a height of 70 gives
                            ' 1 + 3 = 4.
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "2824919:Interlocking rod MK 250-1:" + CStr(dGSM) + ":250mm extension with lock point:" + CStr(dSecondaryInterlockingRod)

                        ElseIf dUnitWidth >= 18.156 And dUnitWidth <= 35.012 And dUnitHeight <= 81 Then
                            '5164490:Brake connector corner drive E1.W.FB-GV
                            If strBEV <> "" Then strBEV += ":"
                            ' The high-velocity envelope for this block is 18.156 to 35.012 wide
                            ' and at most 81 tall, narrower than the first sash block's 40.8125.
                            ' Inside it the connector, shims and end plate are always listed.
                            strBEV += "5164490:Brake connector corner drive E1.W.FB-GV:1:Corner transmission brake connector 1 LP:" + CStr(dCornerTransmission2LP)

                            ' The brake bands are the same as in the normal branch of this block,
                            ' so no 1300 brake is ever listed here.
                            If dUnitWidth > 31.3125 Then
                                '5163430:Window brake FB-GVT 800/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163430:Window brake FB-GVT 800/16 SL:1:Window brake FB-GVT 800/16 SL:" + CStr(dWindowBrake800)
                            ElseIf dUnitWidth > 22.093 Then
                                '5164290:Window brake FB-GVT 600/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5164290:Window brake FB-GVT 600/16 SL:1:Window brake FB-GVT 600/16 SL:" + CStr(dWindowBrake600)
                            ElseIf dUnitWidth >= 18.15625 Then
                                '5163740:Window brake FB-GVT 400/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163740:Window brake FB-GVT 400/16 SL:1:Window brake FB-GVT 400/16 SL:" + CStr(dWindowBrake400)
                            End If

                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "1376N45:Neoprene shipping shim:2:Neoprene shipping shim:" + CStr(dNeopreneShim)

                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "1793209:End cover plate ER-A SL:1:End cover plate:" + CStr(dEndCoverPlate)

                            ' Same 31.313 and 22.094 rod split as the normal branch of this block.
                            If dUnitWidth > 31.313 Then
                                '2824986:Interlocking rod MK 500-1
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "2824986:Interlocking rod MK 500-1:1:500mm extension with lock point:" + CStr(d500InterlockingRodPreCalculated)
                            ElseIf dUnitWidth >= 22.094 Then
                                dGSM += 1
                            End If
                            ' Corner drive and drive rod choices by handle height follow the
                            ' normal branch.
                            Select Case strWindowSplit
                                Case "Centered"
                                    If dUnitHeight >= 56.453 Then
                                        '5167250:Corner drive E1
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167250:Corner drive E1:1:Corner transmission 1 LP:" + CStr(dCornerTransmission)
                                    End If
                                Case "Medium - 28 5/16"" From Bottom of Sash"
                                    If dUnitHeight >= 56.551 Then
                                        '5167150:Corner drive E11.W
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167150:Corner drive E11:1:Corner transmission 2 LP:" + CStr(dGASlideWindow2LP)
                                    End If
                                Case "Low - 18 1/2"" From Bottom of Sash"
                                    If dUnitHeight >= 46.63 Then
                                        '5167250:Corner drive E1
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167250:Corner drive E1:1:Corner transmission 1 LP:" + CStr(dCornerTransmission)
                                    End If
                            End Select
                            '*************************************************************************
                            Select Case strWindowSplit
                                Case "Centered"
                                    If dUnitHeight >= 56.453 Then
                                        '5167180:Drive rod GAM.1400.W.D40
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167180:Drive rod GAM.1400-2.D40:1:40mm gear:" + CStr(dDriveRod)
                                    End If
                                    If dUnitHeight > 76.292 Then
                                        dGSM += 4
                                    ElseIf dUnitHeight >= 56.453 Then
                                        dGSM += 2
                                    End If
                                Case "Medium - 28 5/16"" From Bottom of Sash"
                                    If dUnitHeight >= 56.551 Then
                                        '5167180:Drive rod GAM.1400.W.D40
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167180:Drive rod GAM.1400-2.D40:1:40mm gear:" + CStr(dDriveRod)
                                    End If
                                    If dUnitHeight > 76.295 Then
                                        dGSM += 3
                                    ElseIf dUnitHeight > 66.473 Then
                                        dGSM += 2
                                    ElseIf dUnitHeight >= 56.551 Then
                                        dGSM += 1
                                    End If
                                Case "Low - 18 1/2"" From Bottom of Sash"
                                    If dUnitHeight >= 46.63 Then
                                        '5167180:Drive rod GAM.1400.W.D40
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167180:Drive rod GAM.1400-2.D40:1:40mm gear:" + CStr(dDriveRod)
                                    End If
                                    If dUnitHeight > 76.197 Then
                                        dGSM += 4
                                    ElseIf dUnitHeight > 66.375 Then
                                        dGSM += 3
                                    ElseIf dUnitHeight > 56.551 Then
                                        dGSM += 2
                                    ElseIf dUnitHeight >= 46.63 Then
                                        dGSM += 1
                                    End If
                            End Select
                            '*************************************************************************
                            Dim dHingeQty As Single = 0

                            ' Same hinge rules as the normal branch above, again without a
                            ' two-sides-round case.
                            If SourceWindow.Shape <> WindowTypes.Rectangle Then
                                '5094530:3.5" x 3.5" Brass BB Hinge US10B
                                Dim dShapedWindowSashHeight As Single = 0
                                If SourceWindow.Shape = WindowTypes.OneSideRound Then
                                    Dim dFrameShortSide2 As Single = SourceWindow.Dimensions("Frame Short Side").Value
                                    dShapedWindowSashHeight = dFrameShortSide2 - 1.5
                                    If dShapedWindowSashHeight >= 55 Then
                                        dHingeQty = 4
                                    ElseIf dShapedWindowSashHeight >= 38 Then
                                        dHingeQty = 3
                                    Else
                                        dHingeQty = 2
                                    End If

                                ElseIf SourceWindow.Shape = WindowTypes.Arched Then

                                    Dim dArchFrameRadius As Single = SourceWindow.Dimensions("Frame Radius").Value - 1.5
                                    Dim dBottomY As Single = 0
                                    Dim dBottomX As Single = (SourceWindow.Width - 3) / 2 * ((SourceWindow.Width - 3) / 2)
                                    Dim dRadicand As Single = 0
                                    Dim dTopX As Single = dArchFrameRadius * dArchFrameRadius
                                    dRadicand = dTopX - dBottomX

                                    dBottomY = Sqrt(dRadicand)
                                    dShapedWindowSashHeight = SourceWindow.Height - 3 - dArchFrameRadius + dBottomY

                                Else
                                    If dUnitHeight > 65 Then
                                        dHingeQty = 4
                                    ElseIf dUnitHeight >= 38 Then
                                        dHingeQty = 3
                                    Else
                                        dHingeQty = 2
                                    End If
                                End If

                            Else
                                If dUnitHeight > 65 Then
                                    dHingeQty = 4
                                ElseIf dUnitHeight >= 38 Then
                                    dHingeQty = 3
                                Else
                                    dHingeQty = 2
                                End If
                            End If

                            If dHingeQty > 0 Then
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5094530:3.5"" x 3.5"" Brass BB Hinge US10B:" + CStr(dHingeQty) + ":3.5"" x 3.5"" Brass BB Hinge US10B:" + CStr(dHingeToUse)
                            End If

                            ' The rod entry carries dGSM and is written even when the count is 0.
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "2824919:Interlocking rod MK 250-1:" + CStr(dGSM) + ":250mm extension with lock point:" + CStr(dSecondaryInterlockingRod)
                        End If
                    End If
                End If

                ' French-casement block for the other sash: Sash - Left with LR-R, Sash - Right
                ' with LR-L, or All. These are the opposite pairings to the left/right block, so
                ' for a single sash name with LR hinging exactly one of the two blocks applies.
                ' Its height-based entries are described as passive parts.
                If bIsFrenchCasement And (strWhichAssembly = "Sash - Left" And strHingeing = "LR-R" Or strWhichAssembly = "Sash - Right" And strHingeing = "LR-L" Or strWhichAssembly = "All") Then
                    ' Same Unit Type and Apply Hardware gate as the other sash blocks.
                    If strUnitToUse = "Complete Unit" Or strUnitToUse = "Sash Only" And strApplyHardware = "Yes" Then

                        ' There is no rod counter here. The 250mm rod is appended directly with
                        ' quantity 1 based on width, and height-based rods use the 5167210 and
                        ' 5167220 parts instead.
                        If Not bIsHighVelocityZone Then
                            '5164490:Brake connector corner drive E1.W.FB-GV
                            If dUnitWidth >= 18.15625 Then
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5164490:Brake connector corner drive E1.W.FB-GV:1:Corner transmission brake connector 1 LP:" + CStr(dCornerTransmission2LP)
                            End If

                            ' Brake bands match the left/right block: the 800 above 31.3125, the
                            ' 600 above 22.093 and the 400 from 18.15625.
                            If dUnitWidth > 31.3125 Then
                                '5163430:Window brake FB-GVT 800/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163430:Window brake FB-GVT 800/16 SL:1:Window brake FB-GVT 800/16 SL:" + CStr(dWindowBrake800)
                            ElseIf dUnitWidth > 22.093 Then
                                '5164290:Window brake FB-GVT 600/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5164290:Window brake FB-GVT 600/16 SL:1:Window brake FB-GVT 600/16 SL:" + CStr(dWindowBrake600)
                            ElseIf dUnitWidth >= 18.15625 Then
                                '5163740:Window brake FB-GVT 400/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163740:Window brake FB-GVT 400/16 SL:1:Window brake FB-GVT 400/16 SL:" + CStr(dWindowBrake400)
                            End If
                            ' Shims and end plate start at 18.156, as in the left/right block.
                            If dUnitWidth >= 18.156 Then
                                '1376N45:Neoprene shipping shim
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "1376N45:Neoprene shipping shim:2:Neoprene shipping shim:" + CStr(dNeopreneShim)

                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "1793209:End cover plate ER-A SL:1:End cover plate:" + CStr(dEndCoverPlate)
                            End If
                            ' Above 31.313 the 500mm rod is listed; from 22.094 up to that, one
                            ' 250mm rod is listed at once with quantity 1. Narrower sashes get
                            ' neither.
                            If dUnitWidth > 31.313 Then
                                '2824986:Interlocking rod MK 500-1
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "2824986:Interlocking rod MK 500-1:1:500mm extension with lock point:" + CStr(d500InterlockingRodPreCalculated)
                            ElseIf dUnitWidth >= 22.094 Then
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "2824919:Interlocking rod MK 250-1:1:250mm extension with lock point:" + CStr(dSecondaryInterlockingRod)
                            End If

                            ' Centered and Medium pick the same corner drives as the other sash
                            ' blocks. Low lists the passive lower corner transmission 5167170 with
                            ' the dGASlideDoorOS value instead of corner drive E1.
                            Select Case strWindowSplit
                                Case "Centered"
                                    If dUnitHeight >= 56.453 Then
                                        '5167250:Corner drive E1
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167250:Corner drive E1:1:Corner transmission 1 LP:" + CStr(dCornerTransmission)
                                    End If
                                Case "Medium - 28 5/16"" From Bottom of Sash"
                                    If dUnitHeight >= 56.551 Then
                                        '5167150:Corner drive E11.W
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167150:Corner drive E11:1:Corner transmission 2 LP:" + CStr(dGASlideWindow2LP)
                                    End If
                                Case "Low - 18 1/2"" From Bottom of Sash"
                                    If dUnitHeight >= 46.63 Then
                                        '5167170:Corner drive E1.SBS.U
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167170:Corner drive E1.SBS.U:1:Passive lower corner transmission:" + CStr(dGASlideDoorOS)
                                    End If
                            End Select
                            '*************************************************************************
                            Select Case strWindowSplit
                                ' This height pass lists the double-sash drive rod and the passive
                                ' extensions. Centered adds upper and lower rods in equal numbers:
                                ' 1 each from 56.453 and 2 each above 76.292, so an 80-inch sash
                                ' gets two 5167210 and two 5167220.
                                Case "Centered"
                                    If dUnitHeight >= 56.453 Then
                                        '5167200#01:Double.sash.drive.rod.GASM.1400-2
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167200:Double sash drive rod GASM.1400-2:1:Passive sash drive rod:" + CStr(dDoubleSashDriveRod)
                                    End If
                                    '5167210:Interlocking rod MS.SO.250-1
                                    '5167220:Interlocking rod MS.SU.250-1
                                    If dUnitHeight > 76.292 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:2:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)

                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167220:Interlocking rod MS.SU.250-1:2:Passive lower 250mm extension:" + CStr(dInterlockingRodOSLower)
                                    ElseIf dUnitHeight >= 56.453 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:1:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)

                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167220:Interlocking rod MS.SU.250-1:1:Passive lower 250mm extension:" + CStr(dInterlockingRodOSLower)
                                    End If
                                ' Medium uses only upper rods: 1 from 56.551, 2 above 66.473 and 3
                                ' above 76.295.
                                Case "Medium - 28 5/16"" From Bottom of Sash"
                                    If dUnitHeight >= 56.551 Then
                                        '5167200#01:Double.sash.drive.rod.GASM.1400-2
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167200:Double sash drive rod GASM.1400-2:1:Passive sash drive rod:" + CStr(dDoubleSashDriveRod)
                                    End If
                                    '5167210:Interlocking rod MS.SO.250-1
                                    If dUnitHeight > 76.295 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:3:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)
                                    ElseIf dUnitHeight > 66.473 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:2:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)
                                    ElseIf dUnitHeight >= 56.551 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:1:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)
                                    End If
                                ' Low uses only upper rods, with four bands: 1 from 46.63, 2 above
                                ' 56.551, 3 above 66.375 and 4 above 76.197. A 60-inch sash gets
                                ' 2.
                                Case "Low - 18 1/2"" From Bottom of Sash"
                                    If dUnitHeight >= 46.63 Then
                                        '5167200#01:Double.sash.drive.rod.GASM.1400-2
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167200:Double sash drive rod GASM.1400-2:1:Passive sash drive rod:" + CStr(dDoubleSashDriveRod)
                                    End If
                                    '5167210:Interlocking rod MS.SO.250-1
                                    If dUnitHeight > 76.197 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:4:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)
                                    ElseIf dUnitHeight > 66.375 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:3:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)
                                    ElseIf dUnitHeight > 56.551 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:2:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)
                                    ElseIf dUnitHeight >= 46.63 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:1:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)
                                    End If
                            End Select
                            '*************************************************************************
                            Dim dHingeQty As Single = 0

                            ' The hinge count follows the same shape rules as the left/right
                            ' block, without a two-sides-round case.
                            If SourceWindow.Shape <> WindowTypes.Rectangle Then
                                '5094530:3.5" x 3.5" Brass BB Hinge US10B
                                Dim dShapedWindowSashHeight As Single = 0
                                If SourceWindow.Shape = WindowTypes.OneSideRound Then
                                    Dim dFrameShortSide2 As Single = SourceWindow.Dimensions("Frame Short Side").Value
                                    dShapedWindowSashHeight = dFrameShortSide2 - 1.5
                                    If dShapedWindowSashHeight >= 55 Then
                                        dHingeQty = 4
                                    ElseIf dShapedWindowSashHeight >= 38 Then
                                        dHingeQty = 3
                                    Else
                                        dHingeQty = 2
                                    End If

                                ElseIf SourceWindow.Shape = WindowTypes.Arched Then

                                    Dim dArchFrameRadius As Single = SourceWindow.Dimensions("Frame Radius").Value - 1.5
                                    Dim dBottomY As Single = 0
                                    Dim dBottomX As Single = (SourceWindow.Width - 3) / 2 * ((SourceWindow.Width - 3) / 2)
                                    Dim dRadicand As Single = 0
                                    Dim dTopX As Single = dArchFrameRadius * dArchFrameRadius
                                    dRadicand = dTopX - dBottomX

                                    dBottomY = Sqrt(dRadicand)
                                    dShapedWindowSashHeight = SourceWindow.Height - 3 - dArchFrameRadius + dBottomY

                                Else
                                    If dUnitHeight > 65 Then
                                        dHingeQty = 4
                                    ElseIf dUnitHeight >= 38 Then
                                        dHingeQty = 3
                                    Else
                                        dHingeQty = 2
                                    End If
                                End If

                            Else
                                If dUnitHeight > 65 Then
                                    dHingeQty = 4
                                ElseIf dUnitHeight >= 38 Then
                                    dHingeQty = 3
                                Else
                                    dHingeQty = 2
                                End If
                            End If

                            ' The block ends with the hinge entry. Unlike the other sash blocks,
                            ' it has no closing 250mm rod entry.
                            If dHingeQty > 0 Then
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5094530:3.5"" x 3.5"" Brass BB Hinge US10B:" + CStr(dHingeQty) + ":3.5"" x 3.5"" Brass BB Hinge US10B:" + CStr(dHingeToUse)
                            End If

                        ElseIf dUnitWidth >= 18.156 And dUnitWidth <= 35.012 And dUnitHeight <= 81 Then
                            '5164490:Brake connector corner drive E1.W.FB-GV
                            If strBEV <> "" Then strBEV += ":"
                            ' High-velocity branch for this block, with an envelope of 18.156 to
                            ' 35.012 wide and at most 81 tall. Inside it the connector, shims and
                            ' end plate are always listed.
                            strBEV += "5164490:Brake connector corner drive E1.W.FB-GV:1:Corner transmission brake connector 1 LP:" + CStr(dCornerTransmission2LP)

                            If dUnitWidth > 31.3125 Then
                                '5163430:Window brake FB-GVT 800/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163430:Window brake FB-GVT 800/16 SL:1:Window brake FB-GVT 800/16 SL:" + CStr(dWindowBrake800)
                            ElseIf dUnitWidth > 22.093 Then
                                '5164290:Window brake FB-GVT 600/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5164290:Window brake FB-GVT 600/16 SL:1:Window brake FB-GVT 600/16 SL:" + CStr(dWindowBrake600)
                            ElseIf dUnitWidth >= 18.15625 Then
                                '5163740:Window brake FB-GVT 400/16 SL
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163740:Window brake FB-GVT 400/16 SL:1:Window brake FB-GVT 400/16 SL:" + CStr(dWindowBrake400)
                            End If

                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "1376N45:Neoprene shipping shim:2:Neoprene shipping shim:" + CStr(dNeopreneShim)

                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "1793209:End cover plate ER-A SL:1:End cover plate:" + CStr(dEndCoverPlate)

                            If dUnitWidth > 31.313 Then
                                '2824986:Interlocking rod MK 500-1
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "2824986:Interlocking rod MK 500-1:1:500mm extension with lock point:" + CStr(d500InterlockingRodPreCalculated)
                            ElseIf dUnitWidth >= 22.094 Then
                                ' As in the normal branch, the 250mm rod is listed directly with
                                ' quantity 1 rather than counted.
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "2824919:Interlocking rod MK 250-1:1:250mm extension with lock point:" + CStr(dSecondaryInterlockingRod)
                            End If
                            Select Case strWindowSplit
                                Case "Centered"
                                    If dUnitHeight >= 56.453 Then
                                        '5167250:Corner drive E1
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167250:Corner drive E1:1:Corner transmission 1 LP:" + CStr(dCornerTransmission)
                                    End If
                                Case "Medium - 28 5/16"" From Bottom of Sash"
                                    If dUnitHeight >= 56.551 Then
                                        '5167150:Corner drive E11.W
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167150:Corner drive E11:1:Corner transmission 2 LP:" + CStr(dGASlideWindow2LP)
                                    End If
                                ' The Low split again swaps in the passive lower corner
                                ' transmission.
                                Case "Low - 18 1/2"" From Bottom of Sash"
                                    If dUnitHeight >= 46.63 Then
                                        '5167170:Corner drive E1.SBS.U
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167170:Corner drive E1.SBS.U:1:Passive lower corner transmission:" + CStr(dGASlideDoorOS)
                                    End If
                            End Select
                            '*************************************************************************
                            Select Case strWindowSplit
                                ' These extension tables repeat the normal branch; keep both in
                                ' step when a threshold changes.
                                Case "Centered"
                                    If dUnitHeight >= 56.453 Then
                                        '5167200#01:Double.sash.drive.rod.GASM.1400-2
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167200:Double sash drive rod GASM.1400-2:1:Passive sash drive rod:" + CStr(dDoubleSashDriveRod)
                                    End If
                                    '5167210#01:Interlocking rod MS.SO.250-1
                                    '5167220#01:Interlocking rod MS.SU.250-1
                                    If dUnitHeight > 76.292 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:2:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)

                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167220:Interlocking rod MS.SU.250-1:2:Passive lower 250mm extension:" + CStr(dInterlockingRodOSLower)
                                    ElseIf dUnitHeight >= 56.453 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:1:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)

                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167220:Interlocking rod MS.SU.250-1:1:Passive lower 250mm extension:" + CStr(dInterlockingRodOSLower)
                                    End If
                                Case "Medium - 28 5/16"" From Bottom of Sash"
                                    If dUnitHeight >= 56.551 Then
                                        '5167200#01:Double.sash.drive.rod.GASM.1400-2
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167200:Double sash drive rod GASM.1400-2:1:Passive sash drive rod:" + CStr(dDoubleSashDriveRod)
                                    End If
                                    '5167210#01:Interlocking rod MS.SO.250-1
                                    If dUnitHeight > 76.295 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:3:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)
                                    ElseIf dUnitHeight > 66.473 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:2:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)
                                    ElseIf dUnitHeight >= 56.551 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:1:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)
                                    End If
                                Case "Low - 18 1/2"" From Bottom of Sash"
                                    If dUnitHeight >= 46.63 Then
                                        '5167200#01:Double.sash.drive.rod.GASM.1400-2
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167200:Double sash drive rod GASM.1400-2:1:Passive sash drive rod:" + CStr(dDoubleSashDriveRod)
                                    End If
                                    '5167210#01:Interlocking rod MS.SO.250-1
                                    If dUnitHeight > 76.197 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:4:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)
                                    ElseIf dUnitHeight > 66.375 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:3:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)
                                    ElseIf dUnitHeight > 56.551 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:2:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)
                                    ElseIf dUnitHeight >= 46.63 Then
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5167210:Interlocking rod MS.SO.250-1:1:Passive upper 250mm extension:" + CStr(dInterlockingRodOS)
                                    End If
                            End Select
                            '*************************************************************************
                            Dim dHingeQty As Single = 0

                            ' Same hinge rules as the normal branch of this block.
                            If SourceWindow.Shape <> WindowTypes.Rectangle Then
                                '5094530:3.5" x 3.5" Brass BB Hinge US10B
                                Dim dShapedWindowSashHeight As Single = 0
                                If SourceWindow.Shape = WindowTypes.OneSideRound Then
                                    Dim dFrameShortSide2 As Single = SourceWindow.Dimensions("Frame Short Side").Value
                                    dShapedWindowSashHeight = dFrameShortSide2 - 1.5
                                    If dShapedWindowSashHeight >= 55 Then
                                        dHingeQty = 4
                                    ElseIf dShapedWindowSashHeight >= 38 Then
                                        dHingeQty = 3
                                    Else
                                        dHingeQty = 2
                                    End If

                                ElseIf SourceWindow.Shape = WindowTypes.Arched Then

                                    Dim dArchFrameRadius As Single = SourceWindow.Dimensions("Frame Radius").Value - 1.5
                                    Dim dBottomY As Single = 0
                                    Dim dBottomX As Single = (SourceWindow.Width - 3) / 2 * ((SourceWindow.Width - 3) / 2)
                                    Dim dRadicand As Single = 0
                                    Dim dTopX As Single = dArchFrameRadius * dArchFrameRadius
                                    dRadicand = dTopX - dBottomX

                                    dBottomY = Sqrt(dRadicand)
                                    dShapedWindowSashHeight = SourceWindow.Height - 3 - dArchFrameRadius + dBottomY

                                Else
                                    If dUnitHeight > 65 Then
                                        dHingeQty = 4
                                    ElseIf dUnitHeight >= 38 Then
                                        dHingeQty = 3
                                    Else
                                        dHingeQty = 2
                                    End If
                                End If

                            Else
                                If dUnitHeight > 65 Then
                                    dHingeQty = 4
                                ElseIf dUnitHeight >= 38 Then
                                    dHingeQty = 3
                                Else
                                    dHingeQty = 2
                                End If
                            End If

                            If dHingeQty > 0 Then
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5094530:3.5"" x 3.5"" Brass BB Hinge US10B:" + CStr(dHingeQty) + ":3.5"" x 3.5"" Brass BB Hinge US10B:" + CStr(dHingeToUse)
                            End If

                        End If
                    End If
                End If

                ' French-casement frame block. Unlike the single-casement frame, it lists left and
                ' right keepers with the same count and ignores the handle height.
                If bIsFrenchCasement And (strWhichAssembly = "Frame" Or strWhichAssembly = "All") Then

                    ' The keeper count depends only on width: 2 from 18.15625, 3 from 22.094, and
                    ' 0 below 18.15625.
                    Dim dNoneDirectionHingingFrameAssemblyQTY As Single = 0

                    If Not bIsHighVelocityZone Then
                        If dUnitWidth >= 18.15625 Then
                            '5164350:Frame plate RP FB SL
                            If strBEV <> "" Then strBEV += ":"
                            ' The frame plate quantity is 2 here, against 1 for the
                            ' single-casement frame.
                            strBEV += "5164350:Frame plate RP FB SL:2:Frame plate for window brake:" + CStr(dWindowBrakeFramePlate)
                            dNoneDirectionHingingFrameAssemblyQTY += 2
                            If dUnitWidth >= 22.094 Then
                                dNoneDirectionHingingFrameAssemblyQTY += 1
                            End If
                        End If

                        ' Both keeper hands are listed regardless of hinging, each with the same
                        ' count. Below 18.15625 they are still appended, with quantity 0, and a
                        ' 25-inch unit gets 3 left and 3 right.
                        If strBEV <> "" Then strBEV += ":"
                        strBEV += "4928313:Security Keep SBK.H.9-18 LS:" + CStr(dNoneDirectionHingingFrameAssemblyQTY) + ":Left hand security keeper:" + CStr(dBrakeKeeper)

                        If strBEV <> "" Then strBEV += ":"
                        strBEV += "4928311:Security Keep SBK.H.9-18 RS:" + CStr(dNoneDirectionHingingFrameAssemblyQTY) + ":Right hand security keeper:" + CStr(dBrakeKeeper)

                    ElseIf dUnitWidth >= 18.15625 And dUnitWidth <= 35.012 And dUnitHeight <= 81 Then
                        '5164350:Frame plate RP FB SL
                        If strBEV <> "" Then strBEV += ":"
                        ' The high-velocity frame envelope is 18.15625 to 35.012 wide and at most
                        ' 81 tall. Inside it the plate and keeper counts follow the same width
                        ' rule.
                        strBEV += "5164350:Frame plate RP FB SL:2:Frame plate for window brake:" + CStr(dWindowBrakeFramePlate)
                        dNoneDirectionHingingFrameAssemblyQTY += 2
                        If dUnitWidth >= 22.094 Then
                            dNoneDirectionHingingFrameAssemblyQTY += 1
                        End If

                        If strBEV <> "" Then strBEV += ":"
                        strBEV += "4928313:Security Keep SBK.H.9-18 LS:" + CStr(dNoneDirectionHingingFrameAssemblyQTY) + ":Left hand security keeper:" + CStr(dBrakeKeeper)

                        If strBEV <> "" Then strBEV += ":"
                        strBEV += "4928311:Security Keep SBK.H.9-18 RS:" + CStr(dNoneDirectionHingingFrameAssemblyQTY) + ":Right hand security keeper:" + CStr(dBrakeKeeper)
                    End If
                End If
            ElseIf bIsEntranceDoor Then
                'Vivante Entrance
                Dim strDoorHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True, "")
                ' These door answers are read only on this path. Door Hardware, Hardware Color,
                ' Hinge Type and Hinge Color select lock, strike and hinge parts, and the two
                ' holder/stop answers select the overhead stop part.
                Dim strHardwareColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", True, "")
                Dim strDoorHoldersStops As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Overhead Door Holders/ Stops", True, "")
                Dim strDoorStopsColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Overhead Door Holders/ Stops Color", True, "")
                Dim strHingeType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hinge Type", True, "")
                Dim strHingeColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hinge Color", True, "")

                Dim SubUnit As AWindow

                '//Doors do no show the suWindow level question door size in the B.E.V. so need to reset.
                For Each SubUnit In SourceWindow.SubUnits.GetByType(SubUnitTypes.Panel)
                    ' Width and height are overwritten by each panel sub-unit in turn, so with
                    ' several panels the last one GetByType returns wins. With no panels, the
                    ' values from the custom calculations stay in force.
                    dUnitWidth = SubUnit.Width
                    dUnitHeight = SubUnit.Height
                Next

                'Overhead Door Holders/ Stops

                Dim strDoorStopsToUse As String = ""
                ' Part number and trailing value for the concealed overhead stop entry. They stay
                ' empty and 0 unless a holder type is chosen, the panel width is above 19 and at
                ' most 42, and the stop color is one of the two below.
                Dim lDoorStopsPriceToUse As Single = 0
                ' Not binds tighter than And, so each Not applies only to its own comparison. The
                ' width here is the panel width set in the loop above.
                If Not strDoorHoldersStops = "None" And Not strDoorHoldersStops = "" And dUnitWidth > 19 And dUnitWidth <= 42 Then
                    Dim d5170090IncreaseManual As Single = 0
                    Dim d5171020OpenManual As Single = 0
                    Dim d5014510OpenManual As Single = 0
                    Dim d5016500OpneManual As Single = 0

                    Dim d5014990OnlyManual As Single = 0

                    ' For Oil Rubbed Bronze stops, the part is chosen by stop type, then by width
                    ' band from the widest down: above 39.5, above 34.5, above 29, above 24,
                    ' otherwise. A 36-inch Hold - Open door gets 5169830 and a 22-inch one
                    ' 5169800.
                    If strDoorStopsColor = "Oil Rubbed Bronze" Then
                        lDoorStopsPriceToUse = 67.23

                        If strDoorHoldersStops = "Hold - Open" Then
                            If dUnitWidth > 39.5 Then
                                strDoorStopsToUse = "5170090"
                            ElseIf dUnitWidth > 34.5 Then
                                strDoorStopsToUse = "5169830"
                            ElseIf dUnitWidth > 29 Then
                                strDoorStopsToUse = "5169820"
                            ElseIf dUnitWidth > 24 Then
                                strDoorStopsToUse = "5169810"
                            Else
                                strDoorStopsToUse = "5169800"
                            End If
                        ElseIf strDoorHoldersStops = "Stop Only" Then
                            ' Stop Only has its own five part numbers over the same width bands.
                            If dUnitWidth > 39.5 Then
                                strDoorStopsToUse = "5169930"
                            ElseIf dUnitWidth > 34.5 Then
                                strDoorStopsToUse = "5169920"
                            ElseIf dUnitWidth > 29 Then
                                strDoorStopsToUse = "5169910"
                            ElseIf dUnitWidth > 24 Then
                                strDoorStopsToUse = "5169900"
                            Else
                                strDoorStopsToUse = "5169890"
                            End If
                        ElseIf strDoorHoldersStops = "Friction Hold - Open" Then
                            ' Friction Hold - Open is the third type. A holder answer matching
                            ' none of the three leaves the part number empty.
                            If dUnitWidth > 39.5 Then
                                strDoorStopsToUse = "5170030"
                            ElseIf dUnitWidth > 34.5 Then
                                strDoorStopsToUse = "5170020"
                            ElseIf dUnitWidth > 29 Then
                                strDoorStopsToUse = "5170010"
                            ElseIf dUnitWidth > 24 Then
                                strDoorStopsToUse = "5170000"
                            Else
                                strDoorStopsToUse = "5169990"
                            End If
                        End If
                    ElseIf strDoorStopsColor = "Stainless Steel" Then
                        ' Stainless Steel stops use their own value and part set, with the same
                        ' type and width bands as the bronze set. Any other stop color leaves the
                        ' part empty and the value 0.
                        lDoorStopsPriceToUse = 60.8
                        If strDoorHoldersStops = "Hold - Open" Then
                            If dUnitWidth > 39.5 Then
                                strDoorStopsToUse = "5169880"
                            ElseIf dUnitWidth > 34.5 Then
                                strDoorStopsToUse = "5169870"
                            ElseIf dUnitWidth > 29 Then
                                strDoorStopsToUse = "5169860"
                            ElseIf dUnitWidth > 24 Then
                                strDoorStopsToUse = "5169850"
                            Else
                                strDoorStopsToUse = "5169840"
                            End If
                        ElseIf strDoorHoldersStops = "Stop Only" Then
                            If dUnitWidth > 39.5 Then
                                strDoorStopsToUse = "5169980"
                            ElseIf dUnitWidth > 34.5 Then
                                strDoorStopsToUse = "5169970"
                            ElseIf dUnitWidth > 29 Then
                                strDoorStopsToUse = "5169960"
                            ElseIf dUnitWidth > 24 Then
                                strDoorStopsToUse = "5169950"
                            Else
                                strDoorStopsToUse = "5169940"
                            End If
                        ElseIf strDoorHoldersStops = "Friction Hold - Open" Then
                            If dUnitWidth > 39.5 Then
                                strDoorStopsToUse = "5170080"
                            ElseIf dUnitWidth > 34.5 Then
                                strDoorStopsToUse = "5170070"
                            ElseIf dUnitWidth > 29 Then
                                strDoorStopsToUse = "5170060"
                            ElseIf dUnitWidth > 24 Then
                                strDoorStopsToUse = "5170050"
                            Else
                                strDoorStopsToUse = "5170040"
                            End If
                        End If
                    End If
                End If

                ' Trailing values for the door entries. Each is tied to an entry by where it is
                ' used below, not by its name; for example, the Euro channel entry takes
                ' dSheerBoltNylonSetScrews.
                Dim dMultiPointLockGearToUse As Single = 88.25
                Dim dMultiPointLockExtensionToUse As Single = 32.31
                Dim dCrownHandle As Single = 63.43
                Dim dEndPlugForBronzeSillToUse As Single = 5.12
                Dim dExtensionWithoutLock500 As Single = 8.5
                Dim dReversingGear250mmExtension As Single = 8.39
                Dim dLevelBlockAKL200mm As Single = 7.77
                Dim dLatchAndDeadboltStrikePlate As Single = 5.17


                Dim dRhinoLockBMS135Assem As Single = 9.4
                Dim dTongueFreeWheelingBXL204 As Single = 5.93
                Dim dHeadStrikePlatesForLeftActiveDoor5162420 As Single = 15.94 '//Changed from 14.49
                Dim dHeadStrikePlatesForRightActiveDoor5161750 As Single = 18.33 '//Changed from 14.49

                Dim dCrownHandleHousing As Single = 5
                ' The variables set to 0 here are never reassigned. Entries using them, such as
                ' the astragal lock, rod guides, drive rods and sill channel, carry 0 as their
                ' trailing value.
                Dim dEndPlugForSill As Single = 0
                Dim dSheerBoltNylonSetScrews As Single = 10.77
                Dim dExtensionWithoutFlangeLock650 As Single = 0
                Dim dSheerBoltExtensionMultiPoint300mm As Single = 0
                Dim dSheerBoltMultiPointJoiner85mm As Single = 0
                Dim dAstragalMortiseLock As Single = 0
                Dim dEndPlugForSashGrey As Single = 0
                Dim dIntegratedRodGuide As Single = 0
                Dim dAstragalInteriorTrimPlate As Single = 0

                ' dAstragalInteriorTrimPlate is written as the trailing value of the 4.5-inch
                ' hinge entries below. It follows Hinge Color and stays 0 for any other color,
                ' including Hinge Prep Only.
                If strHingeColor = "Oil Rubbed" Then
                    dAstragalInteriorTrimPlate = 10.25
                ElseIf strHingeColor = "Satin Nickel" Then
                    dAstragalInteriorTrimPlate = 17.7
                ElseIf strHingeColor = "Stainless Steel" Then
                    dAstragalInteriorTrimPlate = 8.93
                End If

                ' Panel hardware gate: Complete Unit, or Sash Only with Door Hardware exactly
                ' "Multi-Point Lock", because And binds before Or. Frame Only units skip to the
                ' frame block.
                If strUnitToUse = "Complete Unit" Or strUnitToUse = "Sash Only" And strDoorHardware = "Multi-Point Lock" Then
                    ' Single-panel door, for Panel 1 or All. The lock test below is an exact match
                    ' on "Multi-Point Lock", while the two-panel blocks use Contains("Multi").
                    If iNumberOfPanelsWide = 1 And (strWhichAssembly = "Panel 1" Or strWhichAssembly = "All") Then

                        ' The stop entry is added whenever a holder type is chosen. It carries the
                        ' part number and value set above, which are empty and 0 if the width or
                        ' color fell outside the selection.
                        If Not strDoorHoldersStops = "None" And Not strDoorHoldersStops = "" Then
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += strDoorStopsToUse + ":Concealed Overhead Door Hold-Open:1:Concealed Overhead Door Hold-Open:" + CStr(lDoorStopsPriceToUse)
                        End If
                        If strDoorHardware = "Multi-Point Lock" Then
                            ' The gear and reversing gear are listed for panel heights from
                            ' 75.203125 to 157.875 inclusive. Outside that range neither appears,
                            ' and the extension table below also gives 0.
                            If dUnitHeight >= 75.203125 And dUnitHeight <= 157.875 Then
                                '5163070:Rhino 45mm Gear:1:Rhino door lock - 45mm backset:88.25
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163070:Rhino 45mm Gear:1:Rhino door lock - 45mm backset:" + CStr(dMultiPointLockGearToUse)
                            End If
                            If dUnitHeight >= 75.203125 And dUnitHeight <= 157.875 Then
                                '5162030:Reversing Gear:1:Reversing Gear:8.39
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5162030:Reversing Gear:1:Reversing Gear:" + CStr(dReversingGear250mmExtension)
                            End If

                            ' 650mm extension count by height: 88.421875 to 106.6875 gives 1, up
                            ' to 132.28125 gives 2, and up to 157.875 gives 3. A 96-inch panel
                            ' takes 1 and a 120-inch panel 2.
                            Dim d650Quantity As Single = 0
                            If dUnitHeight >= 88.421875 And dUnitHeight <= 106.6875 Then
                                d650Quantity = 1
                            ElseIf dUnitHeight > 106.6875 And dUnitHeight <= 132.28125 Then
                                d650Quantity = 2
                            ElseIf dUnitHeight > 132.28125 And dUnitHeight <= 157.875 Then
                                d650Quantity = 3
                            End If

                            ' The extension entry is skipped when the count is 0, so short or
                            ' over-tall panels have no 650mm line.
                            If d650Quantity <> 0 Then
                                '5162980:Rhino 650mm Extension:1:Rhino 650mm extension with lock point:32.31
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5162980:Rhino 650mm Extension:" + CStr(d650Quantity) + ":Extension Rhino 650mm w/ lock point:" + CStr(dMultiPointLockExtensionToUse)
                            End If

                            ' The band strictly between 81.109375 and 88.421875 gets one 250mm
                            ' extension instead, valued with dEndPlugForBronzeSillToUse. From
                            ' 75.203125 to 81.109375 neither extension is added.
                            If dUnitHeight > 81.109375 And dUnitHeight < 88.421875 Then
                                'Extension - 250mm - S.S.
                                '5163160:250mm Extension - S.S.:1:Extension 250mm w/o lock point - S.S.:5.12
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163160:250mm Extension - S.S.:1:Extension 250mm w/o lock point - S.S.:" + CStr(dEndPlugForBronzeSillToUse)
                            End If

                            ' One Euro multipoint channel is always listed once the multipoint
                            ' branch is taken, whatever the height.
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "5071390:Euro Multipoint Channel 12' Length:1:Euro Multipoint Channel 12' Length:" + CStr(dSheerBoltNylonSetScrews)
                        End If


                        'Door Hinge Hinge Out

                        If strUnitToUse = "Complete Unit" And strHingeType.Contains("Ball") Or strUnitToUse = "Sash Only" And Not strHingeColor = "Hinge Prep Only" Then
                            ' Reached for Complete Unit with a hinge type containing "Ball", or
                            ' for Sash Only with any hinge color except Hinge Prep Only. The part
                            ' and description come from Hinge Color; an unlisted color leaves both
                            ' empty, and the entry is still written.
                            Dim strHingeToUse As String = ""
                            Dim strHingeToPart As String = ""
                            If strHingeColor = "Oil Rubbed" Then
                                strHingeToUse = "4.5"" x 4.5"" Brass Ball Bearing Hinge US10B" : strHingeToPart = "5106630"
                            ElseIf strHingeColor = "Satin Nickel" Then
                                strHingeToUse = "4.5"" x 4.5"" Brass Ball Bearing Hinge US15" : strHingeToPart = "5163880"
                            ElseIf strHingeColor = "Stainless Steel" Then
                                strHingeToUse = "4.5"" x 4.5"" Stainless Steel Ball Bearing Hinge US32D" : strHingeToPart = "5032880"
                            End If

                            ' Hinges per panel: 5 from 109 inches tall, otherwise 4, so a 96-inch
                            ' panel takes 4.
                            Dim dHingeQuantity As Single = 0
                            If dUnitHeight >= 109 Then
                                dHingeQuantity = 5
                            Else
                                dHingeQuantity = 4
                            End If

                            ' The hinge description fills both the second and fourth fields, and
                            ' its value is the color-dependent dAstragalInteriorTrimPlate.
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += strHingeToPart + ":" + strHingeToUse + ":" + CStr(dHingeQuantity) + ":" + strHingeToUse + ":" + CStr(dAstragalInteriorTrimPlate)

                        End If

                    End If
                    ' Two-panel leaf matching the hinging code: Panel 1 with AL, Panel 2 with AR,
                    ' or All. It lists the Rhino gear and 650mm extensions, while the other leaf's
                    ' block below gets the Cremona gear and 500mm extensions; All runs both
                    ' blocks.
                    If iNumberOfPanelsWide = 2 And (strWhichAssembly = "Panel 1" And strHingeing = "AL" Or strWhichAssembly = "Panel 2" And strHingeing = "AR" Or strWhichAssembly = "All") Then

                        If Not strDoorHoldersStops = "None" And Not strDoorHoldersStops = "" Then
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += strDoorStopsToUse + ":Concealed Overhead Door Hold-Open:1:Concealed Overhead Door Hold-Open:" + CStr(lDoorStopsPriceToUse)
                        End If
                        ' Contains("Multi") accepts any door hardware answer that includes that
                        ' text.
                        If strDoorHardware.Contains("Multi") Then
                            If dUnitHeight >= 75.203125 And dUnitHeight <= 157.875 Then
                                '5163070:Rhino 45mm Gear:1:Rhino door lock - 45mm backset:88.25
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163070:Rhino 45mm Gear:1:Rhino door lock - 45mm backset:" + CStr(dMultiPointLockGearToUse)
                            End If
                            If dUnitHeight >= 75.203125 And dUnitHeight <= 157.875 Then
                                '5162030:Reversing Gear:1:Reversing Gear:8.39
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5162030:Reversing Gear:1:Reversing Gear:" + CStr(dReversingGear250mmExtension)
                            End If

                            ' Same 650mm extension bands as the single-panel block, so a 110-inch
                            ' leaf takes 2.
                            Dim d650Quantity As Single = 0
                            If dUnitHeight >= 88.421875 And dUnitHeight <= 106.6875 Then
                                d650Quantity = 1
                            ElseIf dUnitHeight > 106.6875 And dUnitHeight <= 132.28125 Then
                                d650Quantity = 2
                            ElseIf dUnitHeight > 132.28125 And dUnitHeight <= 157.875 Then
                                d650Quantity = 3
                            End If

                            If d650Quantity <> 0 Then
                                '5162980:Rhino 650mm Extension:1:Rhino 650mm extension with lock point:32.31
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5162980:Rhino 650mm Extension:" + CStr(d650Quantity) + ":Extension Rhino 650mm w/ lock point:" + CStr(dMultiPointLockExtensionToUse)
                            End If

                            ' Same short 250mm band as the single-panel block.
                            If dUnitHeight > 81.109375 And dUnitHeight < 88.421875 Then
                                'Extension - 250mm - S.S.
                                '5163160:250mm Extension - S.S.:1:Extension 250mm w/o lock point - S.S.:5.12
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163160:250mm Extension - S.S.:1:Extension 250mm w/o lock point - S.S.:" + CStr(dEndPlugForBronzeSillToUse)
                            End If

                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "5071390:Euro Multipoint Channel 12' Length:1:Euro Multipoint Channel 12' Length:" + CStr(dSheerBoltNylonSetScrews)
                        End If

                        'Door Hinge Hinge Out

                        If strUnitToUse = "Complete Unit" And strHingeType.Contains("Ball") Or strUnitToUse = "Sash Only" And Not strHingeColor = "Hinge Prep Only" Then
                            ' The hinge entry is built exactly as in the single-panel block, with
                            ' 4 or 5 hinges at the 109-inch step.
                            Dim strHingeToUse As String = ""
                            Dim strHingeToPart As String = ""
                            If strHingeColor = "Oil Rubbed" Then
                                strHingeToUse = "4.5"" x 4.5"" Brass Ball Bearing Hinge US10B" : strHingeToPart = "5106630"
                            ElseIf strHingeColor = "Satin Nickel" Then
                                strHingeToUse = "4.5"" x 4.5"" Brass Ball Bearing Hinge US15" : strHingeToPart = "5163880"
                            ElseIf strHingeColor = "Stainless Steel" Then
                                strHingeToUse = "4.5"" x 4.5"" Stainless Steel Ball Bearing Hinge US32D" : strHingeToPart = "5032880"
                            End If

                            Dim dHingeQuantity As Single = 0
                            If dUnitHeight >= 109 Then
                                dHingeQuantity = 5
                            Else
                                dHingeQuantity = 4
                            End If


                            If strBEV <> "" Then strBEV += ":"
                            strBEV += strHingeToPart + ":" + strHingeToUse + ":" + CStr(dHingeQuantity) + ":" + strHingeToUse + ":" + CStr(dAstragalInteriorTrimPlate)

                        End If
                    End If
                    ' Other leaf of a two-panel door: Panel 1 with AR, Panel 2 with AL, or All.
                    ' Unlike the previous block, it adds the Cremona gear, 500mm extensions, latch
                    ' and bolt strike plates, dust cups and the astragal set.
                    If iNumberOfPanelsWide = 2 And (strWhichAssembly = "Panel 1" And strHingeing = "AR" Or strWhichAssembly = "Panel 2" And strHingeing = "AL" Or strWhichAssembly = "All") Then

                        If Not strDoorHoldersStops = "None" And Not strDoorHoldersStops = "" Then
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += strDoorStopsToUse + ":Concealed Overhead Door Hold-Open:1:Concealed Overhead Door Hold-Open:" + CStr(lDoorStopsPriceToUse)
                        End If
                        ' The lock parts below are added only for hardware text containing
                        ' "Multi"; the astragal set and hinges after this If do not depend on it.
                        If strDoorHardware.Contains("Multi") Then
                            If dUnitHeight >= 75.203125 And dUnitHeight <= 157.875 Then
                                '5161490:Cremona 45mm Gear:1:Cremona door lock - 45mm backset
                                If strBEV <> "" Then strBEV += ":"
                                ' The Cremona gear entry takes dCrownHandle as its value, within
                                ' the same 75.203125 to 157.875 height range as the other gears.
                                strBEV += "5161490:Cremona 45mm Gear:1:Cremona door lock - 45mm backset:" + CStr(dCrownHandle)
                            End If
                            If dUnitHeight >= 75.203125 And dUnitHeight <= 157.875 Then
                                '5162030:Reversing Gear:1:Reversing Gear:8.39
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5162030:Reversing Gear:1:Reversing Gear:" + CStr(dReversingGear250mmExtension)
                            End If

                            ' 500mm extension count by height: above 81.109375 up to 100.78125
                            ' gives 1, up to 120.46875 gives 2, up to 140.15625 gives 3, and up to
                            ' 157.875 gives 4. A 96-inch leaf takes 1 and a 130-inch leaf 3.
                            Dim d500Quantity As Single = 0
                            If dUnitHeight > 81.109375 And dUnitHeight <= 100.78125 Then
                                d500Quantity = 1
                            ElseIf dUnitHeight > 100.78125 And dUnitHeight <= 120.46875 Then
                                d500Quantity = 2
                            ElseIf dUnitHeight > 120.46875 And dUnitHeight <= 140.15625 Then
                                d500Quantity = 3
                            ElseIf dUnitHeight > 140.15625 And dUnitHeight <= 157.875 Then
                                d500Quantity = 4
                            End If
                            '5163170#01:500mm Extension Without Lock
                            If d500Quantity <> 0 Then
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5163170:500mm Extension Without Lock:" + CStr(d500Quantity) + ":Extension 500mm w/o lock point:" + CStr(dExtensionWithoutLock500)
                            End If

                            ' The strike plate material follows Hardware Color: text containing
                            ' Bronze, Grey or Custom picks brass, and White picks stainless. The
                            ' hand is chosen only for Panel 1 with AR or Panel 2 with AL, so under
                            ' All no latch strike plate is added here.
                            If strHardwareColor.Contains("Bronze") Or strHardwareColor.Contains("Grey") Or strHardwareColor.Contains("Custom") Then
                                If dUnitHeight >= 75.203125 And dUnitHeight <= 157.875 Then
                                    If strWhichAssembly = "Panel 1" And strHingeing = "AR" Then
                                        '5173570:Door Latch & Deadbolt Strike Plate - RH - Brass
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5173570:Door Latch & Deadbolt Strike Plate - RH - Brass:1:Door Latch & Deadbolt Strike Plate - RH - Brass:" + CStr(dLevelBlockAKL200mm)
                                    ElseIf strWhichAssembly = "Panel 2" And strHingeing = "AL" Then
                                        '5173580:Door Latch & Deadbolt Strike Plate - LH - Brass
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5173580:Door Latch & Deadbolt Strike Plate - LH - Brass:1:Door Latch & Deadbolt Strike Plate - LH - Brass:" + CStr(dLevelBlockAKL200mm)
                                    End If
                                End If
                            ElseIf strHardwareColor.Contains("White") Then
                                If dUnitHeight >= 75.203125 And dUnitHeight <= 157.875 Then
                                    If strWhichAssembly = "Panel 1" And strHingeing = "AR" Then
                                        '5173590:Door Latch & Deadbolt Strike Plate - RH - S.S.
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5173590:Door Latch & Deadbolt Strike Plate - RH - S.S.:1:Door Latch & Deadbolt Strike Plate - RH - S.S.:" + CStr(dRhinoLockBMS135Assem)
                                    ElseIf strWhichAssembly = "Panel 2" And strHingeing = "AL" Then
                                        '5173600:Door Latch & Deadbolt Strike Plate - LH - S.S.
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5173600:Door Latch & Deadbolt Strike Plate - LH - S.S.:1:Door Latch & Deadbolt Strike Plate - LH - S.S.:" + CStr(dRhinoLockBMS135Assem)
                                    End If
                                End If
                            End If
                            ' Bolt strike plates and dust cups share one height table: from
                            ' 75.203125 to below 88.421875 gives 2 and 4, up to 106.6875 gives 3
                            ' and 5, up to 132.28125 gives 4 and 6, and up to 157.875 gives 5 and
                            ' 7. A 96-inch leaf gets 3 plates and 5 cups.
                            Dim dRhinoBoltStrikePlateQty As Single = 0
                            Dim dDustCupQty As Single = 0
                            If dUnitHeight >= 75.203125 And dUnitHeight < 88.421875 Then
                                dRhinoBoltStrikePlateQty = 2
                                dDustCupQty = 4
                            ElseIf dUnitHeight >= 88.421875 And dUnitHeight <= 106.6875 Then
                                dRhinoBoltStrikePlateQty = 3
                                dDustCupQty = 5
                            ElseIf dUnitHeight > 106.6875 And dUnitHeight <= 132.28125 Then
                                dRhinoBoltStrikePlateQty = 4
                                dDustCupQty = 6
                            ElseIf dUnitHeight > 132.28125 And dUnitHeight <= 157.875 Then
                                dRhinoBoltStrikePlateQty = 5
                                dDustCupQty = 7
                            End If

                            ' The brass plate takes dLatchAndDeadboltStrikePlate and the stainless
                            ' plate takes dTongueFreeWheelingBXL204 as its value. Other colors add
                            ' no plate, but the dust cups are still listed.
                            If dRhinoBoltStrikePlateQty <> 0 Then
                                If strHardwareColor.Contains("Bronze") Or strHardwareColor.Contains("Grey") Or strHardwareColor.Contains("Custom") Then
                                    If strBEV <> "" Then strBEV += ":"
                                    strBEV += "5173610:Rhino Bolt Strike Plate - Brass:" + CStr(dRhinoBoltStrikePlateQty) + ":Rhino Bolt Strike Plate - Brass:" + CStr(dLatchAndDeadboltStrikePlate)
                                ElseIf strHardwareColor.Contains("White") Then
                                    If strBEV <> "" Then strBEV += ":"
                                    strBEV += "5173620:Rhino Bolt Strike Plate - S.S.:" + CStr(dRhinoBoltStrikePlateQty) + ":Rhino Bolt Strike Plate - S.S.:" + CStr(dTongueFreeWheelingBXL204)
                                End If
                            End If
                            ' Dust cups depend only on height, not on color; they are valued with
                            ' dCrownHandleHousing.
                            If dDustCupQty <> 0 Then
                                '5164030:Dust Cup
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5164030:Dust Cup:" + CStr(dDustCupQty) + ":Dust Cup:" + CStr(dCrownHandleHousing)
                            End If
                            '5071390:Euro Multipoint Channel 12' Length:1:Euro Multipoint Channel 12' Length
                            If strBEV <> "" Then strBEV += ":"
                            ' The channel is listed once for this leaf, as in the other leaf
                            ' block, so All lists it twice on a two-panel door.
                            strBEV += "5071390:Euro Multipoint Channel 12' Length:1:Euro Multipoint Channel 12' Length:" + CStr(dSheerBoltNylonSetScrews)

                        End If

                        ' Astragal set for leaves up to 144 inches tall: the mortise lock, two rod
                        ' guides and a bottom drive rod, then one top drive rod chosen by height.
                        ' Each entry takes a variable that stays 0, so its trailing field is 0.
                        If dUnitHeight <= 144 Then
                            '5173560:Astragal Mortise Lock:1:Astragal Mortise Lock
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "5173560:Astragal Mortise Lock:1:Astragal Mortise Lock:" + CStr(dExtensionWithoutFlangeLock650)

                            '5173510:Integrated Rod Guide:2:Astragal Integrated Rod Guide
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "5173510:Integrated Rod Guide:2:Integrated Rod Guide:" + CStr(dIntegratedRodGuide)

                            '5173520:Bottom Drive Rod - 43.552":1:Bottom Drive Rod - 43.552"
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "5173520:Bottom Drive Rod - 43.552"":1:Bottom Drive Rod - 43.552"":" + CStr(dEndPlugForSashGrey)

                            ' Top rod length by height: above 120 the 94.375-inch rod, above 96
                            ' the 70.375-inch rod, otherwise the 46.375-inch rod. A 100-inch leaf
                            ' gets the 70.375-inch rod.
                            If dUnitHeight > 120 Then
                                '5173550:Top Drive Rod - 94.375":1:Top Drive Rod - 94.375"
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5173550:Top Drive Rod - 94.375"":1:Top Drive Rod - 94.375"":" + CStr(dAstragalMortiseLock)
                            ElseIf dUnitHeight > 96 Then
                                '5173540:Top Drive Rod - 70.375":1:Top Drive Rod - 70.375"
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5173540:Top Drive Rod - 70.375"":1:Top Drive Rod - 70.375"":" + CStr(dSheerBoltMultiPointJoiner85mm)
                            Else
                                '5173530:Top Drive Rod - 46.375":1:Top Drive Rod - 46.375"
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5173530:Top Drive Rod - 46.375"":1:Top Drive Rod - 46.375"":" + CStr(dSheerBoltExtensionMultiPoint300mm)
                            End If
                        End If
                        'Door Hinge Hinge Out

                        If strUnitToUse = "Complete Unit" And strHingeType.Contains("Ball") Or strUnitToUse = "Sash Only" And Not strHingeColor = "Hinge Prep Only" Then
                            ' The hinge entry for this leaf is built exactly as in the other door
                            ' blocks.
                            Dim strHingeToUse As String = ""
                            Dim strHingeToPart As String = ""
                            If strHingeColor = "Oil Rubbed" Then
                                strHingeToUse = "4.5"" x 4.5"" Brass Ball Bearing Hinge US10B" : strHingeToPart = "5106630"
                            ElseIf strHingeColor = "Satin Nickel" Then
                                strHingeToUse = "4.5"" x 4.5"" Brass Ball Bearing Hinge US15" : strHingeToPart = "5163880"
                            ElseIf strHingeColor = "Stainless Steel" Then
                                strHingeToUse = "4.5"" x 4.5"" Stainless Steel Ball Bearing Hinge US32D" : strHingeToPart = "5032880"
                            End If

                            Dim dHingeQuantity As Single = 0
                            If dUnitHeight >= 109 Then
                                dHingeQuantity = 5
                            Else
                                dHingeQuantity = 4
                            End If

                            If strBEV <> "" Then strBEV += ":"
                            strBEV += strHingeToPart + ":" + strHingeToUse + ":" + CStr(dHingeQuantity) + ":" + strHingeToUse + ":" + CStr(dAstragalInteriorTrimPlate)

                        End If
                    End If
                End If

                ' Door frame block, for Frame or All with Complete Unit or Frame Only. It reads
                ' panel width and height after the sub-unit loop, so all of its height tests use
                ' panel sizes.
                If (strWhichAssembly = "Frame" Or strWhichAssembly = "All") AndAlso (strUnitToUse = "Complete Unit" Or strUnitToUse = "Frame Only") Then
                    ' A bronze sill always takes two end plugs, valued with dJambToUse, whatever
                    ' the panel count.
                    If strDoorSill = "Bronze" Then
                        '//5161450:End Plug For Bronze Sill
                        If strBEV <> "" Then strBEV += ":"
                        strBEV += "5161450:End Plug For Bronze Sill:2:End Plug For Bronze Sill:" + CStr(dJambToUse)

                    End If
                    ' Single-panel frame. Latch strike and head strike plates are chosen by
                    ' hinging L or R, and bolt strike plates and dust cups by height, all only
                    ' when the hardware text contains "Multi".
                    If iNumberOfPanelsWide = 1 Then
                        If strDoorHardware.Contains("Multi") Then
                            If strHardwareColor.Contains("Bronze") Or strHardwareColor.Contains("Grey") Or strHardwareColor.Contains("Custom") Then
                                If dUnitHeight >= 75.203125 And dUnitHeight <= 157.875 Then
                                    ' Here the hand follows hinging directly, L giving LH and R
                                    ' giving RH, where the leaf block chooses by panel and AL/AR
                                    ' instead.
                                    If strHingeing = "L" Then
                                        '5173580:Door Latch & Deadbolt Strike Plate - LH - Brass
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5173580:Door Latch & Deadbolt Strike Plate - LH - Brass:1:Door Latch & Deadbolt Strike Plate - LH - Brass:" + CStr(dLevelBlockAKL200mm)

                                    ElseIf strHingeing = "R" Then
                                        '5173570:Door Latch & Deadbolt Strike Plate - RH - Brass
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5173570:Door Latch & Deadbolt Strike Plate - RH - Brass:1:Door Latch & Deadbolt Strike Plate - RH - Brass:" + CStr(dLevelBlockAKL200mm)

                                    End If
                                End If
                            ElseIf strHardwareColor.Contains("White") Then
                                If dUnitHeight >= 75.203125 And dUnitHeight <= 157.875 Then
                                    If strHingeing = "L" Then
                                        '5173600:Door Latch & Deadbolt Strike Plate - LH - S.S.
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5173600:Door Latch & Deadbolt Strike Plate - LH - S.S.:1:Door Latch & Deadbolt Strike Plate - LH - S.S.:" + CStr(dRhinoLockBMS135Assem)

                                    ElseIf strHingeing = "R" Then
                                        '5173590:Door Latch & Deadbolt Strike Plate - RH - S.S.
                                        If strBEV <> "" Then strBEV += ":"
                                        strBEV += "5173590:Door Latch & Deadbolt Strike Plate - RH - S.S.:1:Door Latch & Deadbolt Strike Plate - RH - S.S.:" + CStr(dRhinoLockBMS135Assem)

                                    End If
                                End If

                            End If
                            ' Head strike plate by hinging. Both hands take
                            ' dHeadStrikePlatesForLeftActiveDoor5162420 as their value, and there
                            ' is no height check, so it is listed for any multipoint single door
                            ' hinged L or R.
                            If strHingeing = "L" Then
                                '5162970:Head Strike Plate - Hinge Left:1:Head Strike Plate - Hinge Left
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5162970:Head Strike Plate - Hinge Left:1:Head Strike Plate - Hinge Left:" + CStr(dHeadStrikePlatesForLeftActiveDoor5162420)

                            ElseIf strHingeing = "R" Then
                                '5162550:Head Strike Plate - Hinge Right:1:Head Strike Plate - Hinge Right
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5162550:Head Strike Plate - Hinge Right:1:Head Strike Plate - Hinge Right:" + CStr(dHeadStrikePlatesForLeftActiveDoor5162420)

                            End If
                            ' Same height table as the leaf block, so a 120-inch door gives 4 bolt
                            ' strike plates and 6 dust cups.
                            Dim dRhinoBoltStrikePlateQty As Single = 0
                            Dim dDustCupQty As Single = 0
                            If dUnitHeight >= 75.203125 And dUnitHeight < 88.421875 Then
                                dRhinoBoltStrikePlateQty = 2
                                dDustCupQty = 4
                            ElseIf dUnitHeight >= 88.421875 And dUnitHeight <= 106.6875 Then
                                dRhinoBoltStrikePlateQty = 3
                                dDustCupQty = 5
                            ElseIf dUnitHeight > 106.6875 And dUnitHeight <= 132.28125 Then
                                dRhinoBoltStrikePlateQty = 4
                                dDustCupQty = 6
                            ElseIf dUnitHeight > 132.28125 And dUnitHeight <= 157.875 Then
                                dRhinoBoltStrikePlateQty = 5
                                dDustCupQty = 7
                            End If

                            If dRhinoBoltStrikePlateQty <> 0 Then
                                If strHardwareColor.Contains("Bronze") Or strHardwareColor.Contains("Grey") Or strHardwareColor.Contains("Custom") Then
                                    If strBEV <> "" Then strBEV += ":"
                                    strBEV += "5173610:Rhino Bolt Strike Plate - Brass:" + CStr(dRhinoBoltStrikePlateQty) + ":Rhino Bolt Strike Plate - Brass:" + CStr(dLatchAndDeadboltStrikePlate)
                                ElseIf strHardwareColor.Contains("White") Then
                                    If strBEV <> "" Then strBEV += ":"
                                    strBEV += "5173620:Rhino Bolt Strike Plate - S.S.:" + CStr(dRhinoBoltStrikePlateQty) + ":Rhino Bolt Strike Plate - S.S.:" + CStr(dTongueFreeWheelingBXL204)
                                End If
                            End If
                            If dDustCupQty <> 0 Then
                                '5164030:Dust Cup
                                If strBEV <> "" Then strBEV += ":"
                                strBEV += "5164030:Dust Cup:" + CStr(dDustCupQty) + ":Dust Cup:" + CStr(dCrownHandleHousing)
                            End If
                        End If
                    ElseIf iNumberOfPanelsWide = 2 Then
                        ' Two-panel frame. The head strike plate and sill reinforcement channel
                        ' are chosen by AL or AR, and no Door Hardware test applies; other hinging
                        ' codes add neither.
                        If strHingeing = "AL" Then
                            '5162420:Head Strike Plate For Left Active Door:1:Head Strike Plate For Left Active Door
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "5162420:Head Strike Plate For Left Active Door:1:Head Strike Plate For Left Active Door:" + CStr(dHeadStrikePlatesForLeftActiveDoor5162420)

                        ElseIf strHingeing = "AR" Then
                            '5161750:Head Strike Plate For Right Active Door:1:Head Strike Plate For Right Active Door
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "5161750:Head Strike Plate For Right Active Door:1:Head Strike Plate For Right Active Door:" + CStr(dHeadStrikePlatesForRightActiveDoor5161750)

                        End If

                        ' The sill channel value is dEndPlugForSill, which stays 0.
                        If strHingeing = "AL" Then
                            '5164420:Sill Reinforcement Channel For Left Active Door:1:Sill Reinforcement Channel For Left Active Door
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "5164420:Sill Reinforcement Channel For Left Active Door:1:Sill Reinforcement Channel For Left Active Door:" + CStr(dEndPlugForSill)

                        ElseIf strHingeing = "AR" Then
                            '5164330:Sill Reinforcement Channel For Right Active Door:1:Sill Reinforcement Channel For Right Active Door
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "5164330:Sill Reinforcement Channel For Right Active Door:1:Sill Reinforcement Channel For Right Active Door:" + CStr(dEndPlugForSill)

                        End If

                        ' Two shoot bolt rod guides for doors up to 144 inches tall, the same
                        ' limit as the astragal set; above it they are omitted.
                        If dUnitHeight <= 144 Then
                            '5173500:Shoot Bolt Rod Guide:2:Shoot Bolt Rod Guide
                            If strBEV <> "" Then strBEV += ":"
                            strBEV += "5173500:Shoot Bolt Rod Guide:2:Shoot Bolt Rod Guide:" + CStr(dIntegratedRodGuide)

                        End If
                    End If
                End If
            End If
        ElseIf bIsEntranceDoor Then
            'Vivante French Door add for prep
            If strDoorSill = "Bronze" Then
                '//5161450:End Plug For Bronze Sill
                If strBEV <> "" Then strBEV += ":"
                ' Prep path for entrance doors hinged S or SS. A bronze sill adds two end plugs,
                ' as in the frame block, and strWhichAssembly is not consulted on this path.
                strBEV += "5161450:End Plug For Bronze Sill:2:End Plug For Bronze Sill:" + CStr(dJambToUse)

            End If
            ' SS also adds one stationary sill channel, whose value is the local set to 0 on the
            ' next line.
            If strHingeing = "SS" Then
                Dim dEndPlugForBronzeSill As Single = 0
                If strBEV <> "" Then strBEV += ":"
                strBEV += "5164060:Sill Reinforcement Channel For Stationary French Door:1:Sill Reinforcement Channel For Stationary French Door:" + CStr(dEndPlugForBronzeSill)

            End If
        End If

        ' Empty when no block matched. Otherwise it holds one flat colon list built in block
        ' order, so item order follows the branch order above.
        Return strBEV
    End Function

End Class
