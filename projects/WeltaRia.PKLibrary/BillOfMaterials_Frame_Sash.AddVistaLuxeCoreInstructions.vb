' Adds VistaLuxe core-box manufacturing instructions to a window's "Unit" BOM level and to the
' sub-frame and exterior-nosing parts of the assembly. It first reads the unit's type flags, frame
' and casing answers, jamb depth and floor-sill offset. When the unit is a VistaLuxe 2 core, it
' then writes the core box size, the welder name, a fixed-width saw barcode, and jamb-leg, nose
' and nailing-fin removal per side. Removal per side is worked out from how much of that side is
' covered by attached mulls. Floor-sill routing is the only output not gated by the VistaLuxe 2
' core check, and nothing is written when the window has no "Unit" BOM.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports PK1
Imports PK2
Imports PK3
Imports PK200
Imports TormeVex

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region " VistaLuxe Core Instructions "

    ''' <summary>
    ''' Everything is appended to existing instruction lists and nothing is cleared first, so
    ''' calling this twice for the same window duplicates every instruction. oAssembly must already
    ''' hold the sub-frame and nosing parts, because leg and fin removal are attached by matching
    ''' part descriptions.
    ''' </summary>
    Private Sub AddVistaLuxeCoreInstructions(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        With oAssembly

            ' The interior mull casing lookup built here is keyed by Mull and is consulted later
            ' only for the jamb-leg checks; a mull missing from it never counts toward jamb-leg
            ' removal.
            Dim SMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
            Dim MilenixInteriorMullCasingInfo As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo) = CSSharedFunctions.GetInteriorMullCasingInfo(SMG)

            ' These flags pick the barcode digit group further down. That If/ElseIf chain tests
            ' them in this order: casement/awning direct set, casement or awning, direct set,
            ' exterior door, swinging door transom; only the first true one applies.
            Dim bCasementAwningDirectSet As Boolean = CSSharedFunctions.CC_IsVistaLuxeCasementAwningDirectSet(oWindow)
            Dim bVistaLuxeDirectSet As Boolean = CSSharedFunctions.CC_IsVistaLuxeDirectSet(oWindow)

            Dim bCasement As Boolean = CSSharedFunctions.CC_IsCasement(oWindow)
            Dim bAwning As Boolean = CSSharedFunctions.CC_IsAwning(oWindow)
            Dim bExtDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(oWindow)
            Dim bSwingingDoorTransom As Boolean = CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow)

            ' Despite the variable name, this reads the "Frame Style" answer; its value picks the
            ' barcode line type and the nose removal.
            Dim sHingeType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Style", True)
            Dim sFrameType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True)
            Dim sFrameThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True)
            Dim sSashType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)
            Dim sSideliteOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation", True)

            ' An inswing door whose sidelite is a fixed direct set is handled as outswing from
            ' here on. That gives it barcode type digit "2", lets its jamb legs be removed, and
            ' gives an aluminum sill sill-type "1".
            If sSashType = "Inswing" And sSideliteOperation = "Fixed - Direct Set" Then sSashType = "Outswing"

            Dim sFinType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Nailing Fin", True)
            Dim sJambPrep As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Interior Frame Prep", True)
            Dim sJambDepth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)

            ' Frac2Num turns the fractional jamb-depth answer into a number. With the
            ' drywall-return wood adapter, 0.375 is added, so a "4 9/16" answer becomes 4.9375.
            ' That adjusted depth feeds both the four-inch-jamb test and the aluminum door-sill
            ' length.
            Dim iJambDepth As Single = CommonConstants.Frac2Num(sJambDepth)
            If sJambPrep = "Include Wood Adapter for Drywall Return" Then iJambDepth += 0.375
            ' A positive offset means the unit sits on a floor sill. It shortens the core height,
            ' can block the default sill leg removal, forces sill nailing-fin removal and enables
            ' the floor-sill routing instruction.
            Dim ReturnFloorSillOffset As Single = CSSharedFunctions.CustomValue("ReturnFloorSillOffset", oWindow.ParentCommon, oWindow)

            ' True only when there is a floor-sill offset and the floor sill matches the
            ' complementary unit. In that case the sill jamb leg can still get the default "1 OS"
            ' removal despite the offset.
            Dim bFloorSillOS As Boolean = False
            If ReturnFloorSillOffset > 0 Then
                If CSSharedFunctions.CC_IsVistaLuxeFloorSillToMatchComplementary(oWindow) Then
                    bFloorSillOS = True
                Else
                    bFloorSillOS = False
                End If
            End If

            ' Every instruction below goes into this "Unit" level. When the window has no
            ' multilevel BOM, or no "Unit" entry, the whole body is skipped and nothing is added.
            Dim oUnit As MultilevelBom = Nothing
            If Not oWindow.MultiLevelBOM Is Nothing Then oUnit = oWindow.MultiLevelBOM("Unit")

            Dim iWidth As Single = oWindow.Width
            ' Converted to a fraction rounded up to the nearest 1/64 and suffixed with an inch
            ' mark, so the fractional size is never smaller than the decimal size.
            Dim sWidthIN_Fractional As String = GeneralMath.ConvertDecimalToFraction(iWidth, 1 / 64, GeneralMath.RoundDirection.UP) & """"
            ' The core height excludes the floor-sill offset. For example, a height of 80 with an
            ' offset of 1.5 gives 78.5, and that reduced value is what the size instructions,
            ' welder choice and barcode use.
            Dim iHeight As Single = oWindow.Height - CSSharedFunctions.CustomValue("ReturnFloorSillOffset", oWindow.ParentCommon, oWindow)
            Dim sHeightIN_Fractional As String = GeneralMath.ConvertDecimalToFraction(iHeight, 1 / 64, GeneralMath.RoundDirection.UP) & """"

            ' Nearly every instruction below is gated on this flag. Only the "Route for Floor
            ' Sill" instruction is written without it.
            Dim bVistaLuxe2Core As Boolean = IsVistaLuxe2Core(oWindow)

            ' The five size instructions share one gate. "Core Box Size" joins the two fractional
            ' strings with " X ".
            If oUnit IsNot Nothing Then
                If bVistaLuxe2Core Then oUnit.Instructions.Add(New MultilevelBomInstruction("Core Box Size Width", CStr(iWidth)))
                If bVistaLuxe2Core Then oUnit.Instructions.Add(New MultilevelBomInstruction("Core Box Size Height", CStr(iHeight)))
                If bVistaLuxe2Core Then oUnit.Instructions.Add(New MultilevelBomInstruction("Core Box Size Width (Fractional Inches)", sWidthIN_Fractional))
                If bVistaLuxe2Core Then oUnit.Instructions.Add(New MultilevelBomInstruction("Core Box Size Height (Fractional Inches)", sHeightIN_Fractional))
                If bVistaLuxe2Core Then oUnit.Instructions.Add(New MultilevelBomInstruction("Core Box Size", sWidthIN_Fractional + " X " + sHeightIN_Fractional))

                'expand on Vistalite Core - allow for welder name
                If bVistaLuxe2Core Then
                    ' VB's And binds tighter than Or, so the default welder stays only when the
                    ' unit is not an exterior door and fits 110 by 125 in either orientation. For
                    ' example, 120 x 100 keeps it (second pair), while 120 x 120 fails both pairs
                    ' and switches to "Single Point".
                    Dim WELDER_NAME As String = "GRAF"
                    If bExtDoor Or Not (iWidth <= 110 And iHeight <= 125 Or iWidth <= 125 And iHeight <= 110) Then
                        WELDER_NAME = "Single Point"
                    End If
                    oUnit.Instructions.Add(New MultilevelBomInstruction("Welder Name", WELDER_NAME))
                End If

                If bVistaLuxe2Core Then
                    'prepare pieces to build barcode
                    Dim BARCODE As String
                    ' Each size becomes six digits: three whole digits and three decimals with the
                    ' point removed. For example, 36.5 becomes "036.500" and then "036500". A size
                    ' of 1000 or more, or a negative one, gives seven characters, and the length
                    ' check below then suppresses the barcode.
                    Dim BARCODE_WIDTH_6_DIGIT As String = "000000" : BARCODE_WIDTH_6_DIGIT = Replace(iWidth.ToString("000.000"), ".", "")
                    Dim BARCODE_HEIGHT_6_DIGIT As String = "000000" : BARCODE_HEIGHT_6_DIGIT = Replace(iHeight.ToString("000.000"), ".", "")
                    ' Every digit group starts at zero. A unit matching none of the type branches,
                    ' or a hinge type no Select case lists, keeps zeros in those positions.
                    Dim BARCODE_WINDOW_TYPE_1_DIGIT As String = "0" 'set zero for now
                    Dim BARCODE_FINISH_1_DIGIT As String = "0" 'set zero for now
                    Dim BARCODE_TYPE_1_DIGIT As String = "0" 'set zero for now
                    Dim BARCODE_SILL_TYPE_1_DIGIT As String = "0" 'set zero for now
                    Dim BARCODE_JAMB_DEPTH_1_DIGIT As String = "0" 'set zero for now
                    Dim BARCODE_LINE_TYPE_2_DIGIT As String = "00" 'set zero for now

                    If bCasementAwningDirectSet Then
                        ' Direct-set casement/awning units take window type "2" with finish "2",
                        ' except the "Accent" style, which takes "7" and "3". Each style also gets
                        ' its own line type.
                        Select Case sHingeType
                            Case "Flush" : BARCODE_WINDOW_TYPE_1_DIGIT = "2" : BARCODE_FINISH_1_DIGIT = "2" : BARCODE_LINE_TYPE_2_DIGIT = "03"
                            Case "Accent Plus", "Accent 2.0" : BARCODE_WINDOW_TYPE_1_DIGIT = "2" : BARCODE_FINISH_1_DIGIT = "2" : BARCODE_LINE_TYPE_2_DIGIT = "04"
                            Case "Accent" : BARCODE_WINDOW_TYPE_1_DIGIT = "7" : BARCODE_FINISH_1_DIGIT = "3" : BARCODE_LINE_TYPE_2_DIGIT = "09"
                        End Select
                    ElseIf bCasement Or bAwning Then
                        ' Plain casements and awnings always get window type and finish "1". Only
                        ' the line type depends on the style, and "Flush" and "Accent" share "01".
                        BARCODE_WINDOW_TYPE_1_DIGIT = "1" : BARCODE_FINISH_1_DIGIT = "1"
                        Select Case sHingeType
                            Case "Flush", "Accent" : BARCODE_LINE_TYPE_2_DIGIT = "01"
                            Case "Accent Plus", "Accent 2.0" : BARCODE_LINE_TYPE_2_DIGIT = "02"
                        End Select
                    ElseIf bVistaLuxeDirectSet Then
                        Select Case sHingeType
                            Case "Flush" : BARCODE_WINDOW_TYPE_1_DIGIT = "3" : BARCODE_FINISH_1_DIGIT = "2" : BARCODE_LINE_TYPE_2_DIGIT = "05"
                            Case "Accent Plus", "Accent 2.0" : BARCODE_WINDOW_TYPE_1_DIGIT = "3" : BARCODE_FINISH_1_DIGIT = "2" : BARCODE_LINE_TYPE_2_DIGIT = "06"
                            Case "Accent Match Door" : BARCODE_WINDOW_TYPE_1_DIGIT = "3" : BARCODE_FINISH_1_DIGIT = "2" : BARCODE_LINE_TYPE_2_DIGIT = "07"
                            Case "Accent Match Casement/Awning" : BARCODE_WINDOW_TYPE_1_DIGIT = "6" : BARCODE_FINISH_1_DIGIT = "3" : BARCODE_LINE_TYPE_2_DIGIT = "08"
                        End Select
                    ElseIf bExtDoor Then
                        'get door sill instead of frame type
                        Dim sDoorSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
                        ' Exterior doors always get window type "4" and finish "2". The type, sill
                        ' and jamb-depth digits then come from the swing direction and the door
                        ' sill answer.
                        BARCODE_WINDOW_TYPE_1_DIGIT = "4" : BARCODE_FINISH_1_DIGIT = "2" 'overwrite for SWINGING DOOR
                        ' The type digit is "1" for inswing and "2" for outswing. The jamb-depth
                        ' digit is set only for an inswing door with an aluminum sill; every other
                        ' door keeps "0" there.
                        If sSashType = "Inswing" Then
                            BARCODE_TYPE_1_DIGIT = "1"

                            If sDoorSill = "Aluminum" Then
                                'get outside dimension for door sill length
                                Dim iLen As Single = iJambDepth
                                ' The aluminum sill length starts from the adjusted jamb depth and
                                ' drops by 0.3125 when the flush interior look is chosen. For
                                ' example, a depth of 6.0 with the flush look gives 5.6875.
                                Dim sFlushInteriorLookThreshold As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Flush Interior Look", True)
                                If sFlushInteriorLookThreshold = "Yes" Then iLen = iLen - 0.3125
                                Dim sAle_5_512 As Boolean = False
                                Dim sAle_6_52 As Boolean = False
                                Dim sAle_7_52 As Boolean = False

                                ' Frame thickness "2 1/8"" uses thresholds 5.9375 and 6.9375;
                                ' every other thickness uses 5.5625 and 6.5625. For example,
                                ' 5.6875 is under 5.9375, so it selects the first size at 2 1/8",
                                ' but at any other thickness it selects the second. Exactly one of
                                ' the three flags is set.
                                If sFrameThickness = "2 1/8""" Then
                                    Select Case iLen
                                        Case Is < 5.9375 : sAle_5_512 = True '5-15/16
                                        Case Is < 6.9375 : sAle_6_52 = True '6-15/16
                                        Case Else : sAle_7_52 = True
                                    End Select
                                Else
                                    Select Case iLen
                                        Case Is < 5.5625 : sAle_5_512 = True '5-9/16
                                        Case Is < 6.5625 : sAle_6_52 = True '6-9/16
                                        Case Else : sAle_7_52 = True
                                    End Select
                                End If

                                ' The three sill-size flags map in order to jamb-depth digits "1",
                                ' "2" and "3".
                                If sAle_5_512 Then
                                    BARCODE_JAMB_DEPTH_1_DIGIT = "1"
                                ElseIf sAle_6_52 Then
                                    BARCODE_JAMB_DEPTH_1_DIGIT = "2"
                                ElseIf sAle_7_52 Then
                                    BARCODE_JAMB_DEPTH_1_DIGIT = "3"
                                End If
                            End If
                        ElseIf sSashType = "Outswing" Then
                            BARCODE_TYPE_1_DIGIT = "2"
                        End If

                        ' An inswing aluminum sill gets "5" unless it is a VistaLuxe 2.0 inswing
                        ' sill, which gets "1"; an outswing aluminum sill always gets "1". An
                        ' empty answer is treated the same as "No Sill".
                        Select Case sDoorSill
                            Case "Aluminum"
                                If sSashType = "Inswing" Then
                                    If Not CSSharedFunctions.CC_IsVistaLuxe2_0InswingSill(oWindow) Then
                                        BARCODE_SILL_TYPE_1_DIGIT = "5"
                                    Else
                                        BARCODE_SILL_TYPE_1_DIGIT = "1"
                                    End If
                                Else
                                    BARCODE_SILL_TYPE_1_DIGIT = "1"
                                End If
                            Case "ADA-compliant w/ Thermal Break" : BARCODE_SILL_TYPE_1_DIGIT = "2"
                            Case "ADA-compliant w/o Thermal Break" : BARCODE_SILL_TYPE_1_DIGIT = "3"
                            Case "No Sill", "" : BARCODE_SILL_TYPE_1_DIGIT = "4"
                        End Select
                    ElseIf bSwingingDoorTransom Then
                        ' Swinging door transoms get only window type "5" and finish "2"; every
                        ' other group stays zero.
                        BARCODE_WINDOW_TYPE_1_DIGIT = "5" : BARCODE_FINISH_1_DIGIT = "2"
                    End If

                    ' The barcode is written only when every piece has its fixed length, 19
                    ' characters in all. For example, a 36.5 x 48.25 inswing door with a standard
                    ' aluminum sill, sill size "1" and no line type gives "0365000482504215100".
                    If BARCODE_WIDTH_6_DIGIT.Length = 6 And _
                        BARCODE_HEIGHT_6_DIGIT.Length = 6 And _
                        BARCODE_WINDOW_TYPE_1_DIGIT.Length = 1 And _
                        BARCODE_FINISH_1_DIGIT.Length = 1 And _
                        BARCODE_TYPE_1_DIGIT.Length = 1 And _
                        BARCODE_SILL_TYPE_1_DIGIT.Length = 1 And _
                        BARCODE_JAMB_DEPTH_1_DIGIT.Length = 1 And _
                        BARCODE_LINE_TYPE_2_DIGIT.Length = 2 Then

                        BARCODE = BARCODE_WIDTH_6_DIGIT & BARCODE_HEIGHT_6_DIGIT & BARCODE_WINDOW_TYPE_1_DIGIT & BARCODE_FINISH_1_DIGIT & _
                               BARCODE_TYPE_1_DIGIT & BARCODE_SILL_TYPE_1_DIGIT & BARCODE_JAMB_DEPTH_1_DIGIT & BARCODE_LINE_TYPE_2_DIGIT
                        oUnit.Instructions.Add(New MultilevelBomInstruction("VistaLuxe Saw Barcode", BARCODE))
                    End If
                End If

                ' Each side's mull list keeps only mulls whose type is not None. Those lists drive
                ' the jamb-leg checks, which also require the interior casing test, and the
                ' nailing-fin checks, which use every listed mull.
                Dim HMullCore As New MullList
                For Each oMull As Mull In oWindow.TopMulls
                    If oMull.MullType <> MullTypes.None Then HMullCore.Add(oMull)
                Next
                Dim BMullCore As New MullList
                For Each oMull As Mull In oWindow.BottomMulls
                    If oMull.MullType <> MullTypes.None Then BMullCore.Add(oMull)
                Next
                Dim LMullCore As New MullList
                For Each oMull As Mull In oWindow.LeftMulls
                    If oMull.MullType <> MullTypes.None Then LMullCore.Add(oMull)
                Next
                Dim RMullCore As New MullList
                For Each oMull As Mull In oWindow.RightMulls
                    If oMull.MullType <> MullTypes.None Then RMullCore.Add(oMull)
                Next

                If bVistaLuxe2Core Then
                    Dim bFourInchJamb As Boolean = False
                    ' The four-inch-jamb case is a depth over 2.8125 up to and including 3.3125,
                    ' measured after the wood-adapter allowance.
                    If iJambDepth > 2.8125 And iJambDepth <= 3.3125 Then bFourInchJamb = True
                    Dim bCanRemoveJamb As Boolean = False
                    ' Jamb legs can be removed unless the unit is an inswing exterior door or an
                    ' inswing swinging door transom. The default on each side is then "Remove Jamb
                    ' Leg 1 OS", otherwise "No Leg Removal".
                    If Not (sSashType = "Inswing" And (bExtDoor Or bSwingingDoorTransom)) Then bCanRemoveJamb = True

                    Dim sJambLRemoval As String = "No Leg Removal"
                    If bCanRemoveJamb Then sJambLRemoval = "Remove Jamb Leg 1 OS"

                    ' When mulls exist on this side, only the mull overlap decides the result. If
                    ' none of them passes the casing test, the total stays 0 and the default is
                    ' kept; the jamb-prep and four-inch-jamb rules below are reached only when
                    ' there are no mulls at all.
                    If HMullCore.Count > 0 Then
                        Dim dRemovedJambTotal As Single = 0
                        For Each oMull As Mull In HMullCore
                            Dim bHasCmnCheckTrack As Boolean = False
                            ' A mull counts toward leg removal only when its interior casing info
                            ' text starts with "Basic" and its visible "Interior Mull Casing"
                            ' answer is 5/16" or "Standard (5/16")".
                            If oMull.MullType <> MullTypes.None AndAlso MilenixInteriorMullCasingInfo.ContainsKey(oMull) Then
                                Dim MilenixInteriorMullCasingMullInfo As CommonConstants.MilenixInteriorMullCasingInfo = MilenixInteriorMullCasingInfo(oMull)
                                Dim sInteriorMullCasingThk As String = ""
                                Dim mqInteriorMullCasing As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Interior Mull Casing")
                                ' Any missing or hidden question or answer leaves the thickness
                                ' empty, so that mull does not count.
                                If Not mqInteriorMullCasing Is Nothing Then If mqInteriorMullCasing.Visible Then If Not mqInteriorMullCasing.CurrentAnswer Is Nothing Then If mqInteriorMullCasing.CurrentAnswer.Visible Then sInteriorMullCasingThk = mqInteriorMullCasing.CurrentAnswer.DisplayName
                                If MilenixInteriorMullCasingMullInfo.ToString().StartsWith("Basic") AndAlso (sInteriorMullCasingThk = "5/16""" Or sInteriorMullCasingThk = "Standard (5/16"")") Then bHasCmnCheckTrack = True
                            End If

                            If bHasCmnCheckTrack Then
                                ' Despite the swapped names, dPartialEndX is the overlap start and
                                ' dPartialStartX the overlap end, with the mull clamped to the
                                ' window's X range. For example, window 0..60 and mull 10..80 give
                                ' 10..60, so 50 is added; a mull entirely outside adds nothing.
                                Dim dPartialEndX As Single = oWindow.StartX : If oMull.StartX > oWindow.StartX Then dPartialEndX = oMull.StartX
                                Dim dPartialStartX As Single = oWindow.EndX : If oMull.EndX < oWindow.EndX Then dPartialStartX = oMull.EndX
                                If dPartialStartX - dPartialEndX > 0 Then dRemovedJambTotal += dPartialStartX - dPartialEndX
                            End If

                        Next
                        ' Overlaps are summed, so coverage equal to the width (within
                        ' SinglesAreEqual) or above it gives full removal ("Leg 2"). Anything less
                        ' gives "CUSTOM"; in the 0..60 example, 50 gives "CUSTOM".
                        If dRemovedJambTotal > 0 Then
                            If CommonConstants.SinglesAreEqual(dRemovedJambTotal, oWindow.Width) Or dRemovedJambTotal > oWindow.Width Then
                                sJambLRemoval = "Remove Jamb Leg 2"
                            Else
                                sJambLRemoval = "Remove Jamb Leg CUSTOM"
                            End If
                        End If
                    ElseIf HMullCore.Count = 0 And sJambPrep = "Frame Legs Removed (Standard)" Then 'when no horizontals
                        ' With no head mulls, the rules apply in this order: standard
                        ' frame-legs-removed prep, then four-inch jamb, then leaving one leg for
                        ' drywall. The first match wins, and otherwise the default from above
                        ' stays.
                        sJambLRemoval = "Remove Jamb Leg 2"
                    ElseIf HMullCore.Count = 0 And bFourInchJamb Then
                        sJambLRemoval = "Remove Jamb Leg 2"
                    ElseIf HMullCore.Count = 0 And sJambPrep = "Leave 1 Frame Leg to Capture 1/2"" Drywall" Then 'when no horizontals
                        sJambLRemoval = "Remove Jamb Leg 1 IS"
                    End If
                    oUnit.Instructions.Add(New MultilevelBomInstruction("Sub Frame Head", sJambLRemoval))
                    ' Checks run in this order so that a later match overrides an earlier one:
                    ' "Remove Jamb Leg 2" gives "2", "No Leg Removal" gives "None" and "CUSTOM"
                    ' gives "Custom". Each possible side value hits at least one check, so reusing
                    ' sJambLInstr for the later sides never carries over a stale value.
                    Dim sJambLInstr As String = ""
                    If sJambLRemoval.Contains("1 IS") Then sJambLInstr = "1 IS"
                    If sJambLRemoval.Contains("1 OS") Then sJambLInstr = "1 OS"
                    If sJambLRemoval.Contains("2") Then sJambLInstr = "2"
                    If sJambLRemoval.Contains("No") Then sJambLInstr = "None"
                    If sJambLRemoval.Contains("CUSTOM") Then sJambLInstr = "Custom"
                    ' The per-part "Leg Removal" goes on parts described exactly as the sub-frame
                    ' side, or whose description contains the matching exterior nosing side.
                    For Each oPart As MultilevelBomPart In oAssembly.Parts
                        If oPart.Description = "Sub Frame Head" Or oPart.Description.Contains("Exterior Nosing Head") Then
                            oPart.Instructions.Add(New MultilevelBomInstruction("Leg Removal", sJambLInstr))
                        End If
                    Next

                    Dim sJambBRemoval As String = "No Leg Removal"
                    ' The sill default needs both removable legs and either no floor-sill offset
                    ' or a floor sill matching the complementary unit; otherwise it stays "No Leg
                    ' Removal".
                    If bCanRemoveJamb And (ReturnFloorSillOffset = 0 OrElse bFloorSillOS) Then sJambBRemoval = "Remove Jamb Leg 1 OS"

                    ' Exterior doors always get "N/A" for the sill, and mulls below them are not
                    ' examined.
                    If bExtDoor Then
                        sJambBRemoval = "N/A"
                    Else
                        If BMullCore.Count > 0 Then
                            Dim dRemovedJambTotal As Single = 0
                            For Each oMull As Mull In BMullCore
                                Dim bHasCmnCheckTrack As Boolean = False
                                If oMull.MullType <> MullTypes.None AndAlso MilenixInteriorMullCasingInfo.ContainsKey(oMull) Then
                                    Dim MilenixInteriorMullCasingMullInfo As CommonConstants.MilenixInteriorMullCasingInfo = MilenixInteriorMullCasingInfo(oMull)
                                    Dim sInteriorMullCasingThk As String = ""
                                    Dim mqInteriorMullCasing As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Interior Mull Casing")
                                    If Not mqInteriorMullCasing Is Nothing Then If mqInteriorMullCasing.Visible Then If Not mqInteriorMullCasing.CurrentAnswer Is Nothing Then If mqInteriorMullCasing.CurrentAnswer.Visible Then sInteriorMullCasingThk = mqInteriorMullCasing.CurrentAnswer.DisplayName
                                    If MilenixInteriorMullCasingMullInfo.ToString().StartsWith("Basic") AndAlso (sInteriorMullCasingThk = "5/16""" Or sInteriorMullCasingThk = "Standard (5/16"")") Then bHasCmnCheckTrack = True
                                End If

                                If bHasCmnCheckTrack Then
                                    Dim dPartialEndX As Single = oWindow.StartX : If oMull.StartX > oWindow.StartX Then dPartialEndX = oMull.StartX
                                    Dim dPartialStartX As Single = oWindow.EndX : If oMull.EndX < oWindow.EndX Then dPartialStartX = oMull.EndX
                                    If dPartialStartX - dPartialEndX > 0 Then dRemovedJambTotal += dPartialStartX - dPartialEndX
                                End If
                            Next
                            If dRemovedJambTotal > 0 Then
                                If CommonConstants.SinglesAreEqual(dRemovedJambTotal, oWindow.Width) Or dRemovedJambTotal > oWindow.Width Then
                                    sJambBRemoval = "Remove Jamb Leg 2"
                                Else
                                    sJambBRemoval = "Remove Jamb Leg CUSTOM"
                                End If
                            End If
                        ElseIf BMullCore.Count = 0 And sJambPrep = "Frame Legs Removed (Standard)" Then 'when no horizontals
                            sJambBRemoval = "Remove Jamb Leg 2"
                        ElseIf BMullCore.Count = 0 And bFourInchJamb Then
                            sJambBRemoval = "Remove Jamb Leg 2"
                        ElseIf BMullCore.Count = 0 And sJambPrep = "Leave 1 Frame Leg to Capture 1/2"" Drywall" Then 'when no horizontals
                            sJambBRemoval = "Remove Jamb Leg 1 IS"
                        End If
                    End If
                    oUnit.Instructions.Add(New MultilevelBomInstruction("Sub Frame Sill", sJambBRemoval))
                    If sJambBRemoval.Contains("1 IS") Then sJambLInstr = "1 IS"
                    If sJambBRemoval.Contains("1 OS") Then sJambLInstr = "1 OS"
                    If sJambBRemoval.Contains("2") Then sJambLInstr = "2"
                    If sJambBRemoval.Contains("No") Then sJambLInstr = "None"
                    If sJambBRemoval.Contains("CUSTOM") Then sJambLInstr = "Custom"
                    ' Only the sill can be "N/A"; for the sill parts it maps to "N/A", and for any
                    ' other sill value this check changes nothing.
                    If sJambBRemoval.Contains("N/A") Then sJambLInstr = "N/A"
                    For Each oPart As MultilevelBomPart In oAssembly.Parts
                        If oPart.Description = "Sub Frame Sill" Or oPart.Description.Contains("Exterior Nosing Sill") Then
                            oPart.Instructions.Add(New MultilevelBomInstruction("Leg Removal", sJambLInstr))
                        End If
                    Next

                    ' The left side uses the same overlap rules, measured along Y between the
                    ' window's StartY and EndY.
                    Dim sJambLeftRemoval As String = "No Leg Removal"
                    If bCanRemoveJamb Then sJambLeftRemoval = "Remove Jamb Leg 1 OS"

                    If LMullCore.Count > 0 Then
                        Dim dRemovedJambTotal As Single = 0
                        Dim dStartY As Single = oWindow.StartY
                        Dim dEndY As Single = oWindow.EndY

                        ' For a South-facing window, the left side's usable end is pulled in by
                        ' Height minus the "Frame Short Side" dimension. For example, a height of
                        ' 60 with a short side of 48 lowers dEndY by 12, so the side measures 48.
                        If oWindow.Facing = FacingTypes.South Then
                            Dim mdShortSide As Dimension = oWindow.Dimensions("Frame Short Side")
                            If Not mdShortSide Is Nothing Then dEndY -= (oWindow.Height - mdShortSide.Value)
                        End If

                        For Each oMull As Mull In LMullCore
                            Dim bHasCmnCheckTrack As Boolean = False
                            If oMull.MullType <> MullTypes.None AndAlso MilenixInteriorMullCasingInfo.ContainsKey(oMull) Then
                                Dim MilenixInteriorMullCasingMullInfo As CommonConstants.MilenixInteriorMullCasingInfo = MilenixInteriorMullCasingInfo(oMull)
                                Dim sInteriorMullCasingThk As String = ""
                                Dim mqInteriorMullCasing As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Interior Mull Casing")
                                If Not mqInteriorMullCasing Is Nothing Then If mqInteriorMullCasing.Visible Then If Not mqInteriorMullCasing.CurrentAnswer Is Nothing Then If mqInteriorMullCasing.CurrentAnswer.Visible Then sInteriorMullCasingThk = mqInteriorMullCasing.CurrentAnswer.DisplayName
                                If MilenixInteriorMullCasingMullInfo.ToString().StartsWith("Basic") AndAlso (sInteriorMullCasingThk = "5/16""" Or sInteriorMullCasingThk = "Standard (5/16"")") Then bHasCmnCheckTrack = True
                            End If

                            If bHasCmnCheckTrack Then
                                ' Same clamp as for the head, along Y: dPartialEndY is the overlap
                                ' start and dPartialStartY the overlap end.
                                Dim dPartialEndY As Single = dStartY : If oMull.StartY > dStartY Then dPartialEndY = oMull.StartY
                                Dim dPartialStartY As Single = dEndY : If oMull.EndY < dEndY Then dPartialStartY = oMull.EndY
                                If dPartialStartY - dPartialEndY > 0 Then dRemovedJambTotal += dPartialStartY - dPartialEndY
                            End If
                        Next
                        If dRemovedJambTotal > 0 Then
                            ' Full removal is judged against the shortened side length (dEndY -
                            ' dStartY), not the window height.
                            If CommonConstants.SinglesAreEqual(dRemovedJambTotal, dEndY - dStartY) Or dRemovedJambTotal > (dEndY - dStartY) Then
                                sJambLeftRemoval = "Remove Jamb Leg 2"
                            Else
                                sJambLeftRemoval = "Remove Jamb Leg CUSTOM"
                            End If
                        End If
                    ElseIf LMullCore.Count = 0 And sJambPrep = "Frame Legs Removed (Standard)" Then 'when no verticals
                        sJambLeftRemoval = "Remove Jamb Leg 2"
                    ElseIf LMullCore.Count = 0 And bFourInchJamb Then
                        sJambLeftRemoval = "Remove Jamb Leg 2"
                    ElseIf LMullCore.Count = 0 And sJambPrep = "Leave 1 Frame Leg to Capture 1/2"" Drywall" Then 'when no verticals
                        sJambLeftRemoval = "Remove Jamb Leg 1 IS"
                    End If
                    oUnit.Instructions.Add(New MultilevelBomInstruction("Sub Frame Left Side", sJambLeftRemoval))
                    If sJambLeftRemoval.Contains("1 IS") Then sJambLInstr = "1 IS"
                    If sJambLeftRemoval.Contains("1 OS") Then sJambLInstr = "1 OS"
                    If sJambLeftRemoval.Contains("2") Then sJambLInstr = "2"
                    If sJambLeftRemoval.Contains("No") Then sJambLInstr = "None"
                    If sJambLeftRemoval.Contains("CUSTOM") Then sJambLInstr = "Custom"
                    For Each oPart As MultilevelBomPart In oAssembly.Parts
                        If oPart.Description = "Sub Frame Left Side" Or oPart.Description.Contains("Exterior Nosing Left Side") Then
                            oPart.Instructions.Add(New MultilevelBomInstruction("Leg Removal", sJambLInstr))
                        End If
                    Next

                    Dim sJambRightRemoval As String = "No Leg Removal"
                    If bCanRemoveJamb Then sJambRightRemoval = "Remove Jamb Leg 1 OS"

                    If RMullCore.Count > 0 Then
                        Dim dRemovedJambTotal As Single = 0
                        Dim dStartY As Single = oWindow.StartY
                        Dim dEndY As Single = oWindow.EndY

                        ' The right side is shortened for North-facing windows, where the left
                        ' side is shortened for South-facing ones; the subtraction is the same.
                        If oWindow.Facing = FacingTypes.North Then
                            Dim mdShortSide As Dimension = oWindow.Dimensions("Frame Short Side")
                            If Not mdShortSide Is Nothing Then dEndY -= (oWindow.Height - mdShortSide.Value)
                        End If

                        For Each oMull As Mull In RMullCore
                            Dim bHasCmnCheckTrack As Boolean = False
                            If oMull.MullType <> MullTypes.None AndAlso MilenixInteriorMullCasingInfo.ContainsKey(oMull) Then
                                Dim MilenixInteriorMullCasingMullInfo As CommonConstants.MilenixInteriorMullCasingInfo = MilenixInteriorMullCasingInfo(oMull)
                                Dim sInteriorMullCasingThk As String = ""
                                Dim mqInteriorMullCasing As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Interior Mull Casing")
                                If Not mqInteriorMullCasing Is Nothing Then If mqInteriorMullCasing.Visible Then If Not mqInteriorMullCasing.CurrentAnswer Is Nothing Then If mqInteriorMullCasing.CurrentAnswer.Visible Then sInteriorMullCasingThk = mqInteriorMullCasing.CurrentAnswer.DisplayName
                                If MilenixInteriorMullCasingMullInfo.ToString().StartsWith("Basic") AndAlso (sInteriorMullCasingThk = "5/16""" Or sInteriorMullCasingThk = "Standard (5/16"")") Then bHasCmnCheckTrack = True
                            End If

                            If bHasCmnCheckTrack Then
                                Dim dPartialEndY As Single = dStartY : If oMull.StartY > dStartY Then dPartialEndY = oMull.StartY
                                Dim dPartialStartY As Single = dEndY : If oMull.EndY < dEndY Then dPartialStartY = oMull.EndY
                                If dPartialStartY - dPartialEndY > 0 Then dRemovedJambTotal += dPartialStartY - dPartialEndY
                            End If
                        Next
                        If dRemovedJambTotal > 0 Then
                            If CommonConstants.SinglesAreEqual(dRemovedJambTotal, dEndY - dStartY) Or dRemovedJambTotal > (dEndY - dStartY) Then
                                sJambRightRemoval = "Remove Jamb Leg 2"
                            Else
                                sJambRightRemoval = "Remove Jamb Leg CUSTOM"
                            End If
                        End If
                    ElseIf RMullCore.Count = 0 And sJambPrep = "Frame Legs Removed (Standard)" Then 'when no verticals
                        sJambRightRemoval = "Remove Jamb Leg 2"
                    ElseIf RMullCore.Count = 0 And bFourInchJamb Then
                        sJambRightRemoval = "Remove Jamb Leg 2"
                    ElseIf RMullCore.Count = 0 And sJambPrep = "Leave 1 Frame Leg to Capture 1/2"" Drywall" Then 'when no verticals
                        sJambRightRemoval = "Remove Jamb Leg 1 IS"
                    End If
                    oUnit.Instructions.Add(New MultilevelBomInstruction("Sub Frame Right Side", sJambRightRemoval))
                    If sJambRightRemoval.Contains("1 IS") Then sJambLInstr = "1 IS"
                    If sJambRightRemoval.Contains("1 OS") Then sJambLInstr = "1 OS"
                    If sJambRightRemoval.Contains("2") Then sJambLInstr = "2"
                    If sJambRightRemoval.Contains("No") Then sJambLInstr = "None"
                    If sJambRightRemoval.Contains("CUSTOM") Then sJambLInstr = "Custom"
                    For Each oPart As MultilevelBomPart In oAssembly.Parts
                        If oPart.Description = "Sub Frame Right Side" Or oPart.Description.Contains("Exterior Nosing Right Side") Then
                            oPart.Instructions.Add(New MultilevelBomInstruction("Leg Removal", sJambLInstr))
                        End If
                    Next
                End If
                If bVistaLuxe2Core Then
                    ' The nose is removed only for a direct set with the "Accent Match
                    ' Casement/Awning" style, or a casement/awning direct set with the "Accent"
                    ' style. Otherwise "No" is written.
                    Dim sNosieRemoval As String = "No"
                    If (CSSharedFunctions.CC_IsVistaLuxeDirectSet(oWindow) And sHingeType = "Accent Match Casement/Awning") Or
                       (CSSharedFunctions.CC_IsVistaLuxeCasementAwningDirectSet(oWindow) And sHingeType = "Accent") Then sNosieRemoval = "Yes"
                    oUnit.Instructions.Add(New MultilevelBomInstruction("Nose Removal", sNosieRemoval))
                End If

                If bVistaLuxe2Core Then
                    Dim sNailFinRemovalHead As String = "No Removal"
                    Dim sNailFinRemovalSill As String = "No Removal"
                    Dim sNailFinRemovalLSide As String = "No Removal"
                    Dim sNailFinRemovalRSide As String = "No Removal"
                    ' A "No" nailing-fin answer marks all four sides "Remove" without looking at
                    ' mulls.
                    If sFinType = "No" Then
                        'remove all around and don't need to check for partial removal
                        sNailFinRemovalLSide = "Remove"
                        sNailFinRemovalRSide = "Remove"
                        sNailFinRemovalHead = "Remove"
                        sNailFinRemovalSill = "Remove"
                    Else
                        If LMullCore.Count > 0 Then
                            Dim dRemovedNailFinLengths As Single = 0
                            Dim dStartY As Single = oWindow.StartY
                            Dim dEndY As Single = oWindow.EndY
                            If oWindow.Facing = FacingTypes.South Then
                                Dim mdShortSide As Dimension = oWindow.Dimensions("Frame Short Side")
                                If Not mdShortSide Is Nothing Then dEndY -= (oWindow.Height - mdShortSide.Value)
                            End If

                            For Each oMull As Mull In LMullCore
                                Dim bHasCmnCheckTrack As Boolean = False
                                ' Unlike the jamb legs, every mull in the side list counts for fin
                                ' removal, with no casing test, because the lists already exclude
                                ' MullTypes.None.
                                If oMull.MullType <> MullTypes.None Then bHasCmnCheckTrack = True
                                If bHasCmnCheckTrack Then
                                    Dim dPartialStartY As Single = dStartY : If oMull.StartY > dStartY Then dPartialStartY = oMull.StartY
                                    Dim dPartialEndY As Single = dEndY : If oMull.EndY < dEndY Then dPartialEndY = oMull.EndY
                                    If dPartialEndY - dPartialStartY > 0 Then dRemovedNailFinLengths += dPartialEndY - dPartialStartY
                                End If
                            Next
                            If dRemovedNailFinLengths > 0 Then
                                If CommonConstants.SinglesAreEqual(dRemovedNailFinLengths, dEndY - dStartY) Or dRemovedNailFinLengths > (dEndY - dStartY) Then
                                    sNailFinRemovalLSide = "Remove"
                                Else
                                    ' A partial result carries the covered length as the Single's
                                    ' default text plus an inch mark, for example "Partial Removal
                                    ' (24")".
                                    sNailFinRemovalLSide = "Partial Removal (" & dRemovedNailFinLengths & """)"
                                End If
                            End If
                        End If

                        If RMullCore.Count > 0 Then
                            Dim dRemovedNailFinLengths As Single = 0
                            Dim dStartY As Single = oWindow.StartY
                            Dim dEndY As Single = oWindow.EndY
                            If oWindow.Facing = FacingTypes.North Then
                                Dim mdShortSide As Dimension = oWindow.Dimensions("Frame Short Side")
                                If Not mdShortSide Is Nothing Then dEndY -= (oWindow.Height - mdShortSide.Value)
                            End If

                            For Each oMull As Mull In RMullCore
                                Dim bHasCmnCheckTrack As Boolean = False
                                If oMull.MullType <> MullTypes.None Then bHasCmnCheckTrack = True
                                If bHasCmnCheckTrack Then
                                    Dim dPartialStartY As Single = dStartY : If oMull.StartY > dStartY Then dPartialStartY = oMull.StartY
                                    Dim dPartialEndY As Single = dEndY : If oMull.EndY < dEndY Then dPartialEndY = oMull.EndY
                                    If dPartialEndY - dPartialStartY > 0 Then dRemovedNailFinLengths += dPartialEndY - dPartialStartY
                                End If
                            Next
                            If dRemovedNailFinLengths > 0 Then
                                If CommonConstants.SinglesAreEqual(dRemovedNailFinLengths, dEndY - dStartY) Or dRemovedNailFinLengths > (dEndY - dStartY) Then
                                    sNailFinRemovalRSide = "Remove"
                                Else
                                    sNailFinRemovalRSide = "Partial Removal (" & dRemovedNailFinLengths & """)"
                                End If
                            End If
                        End If

                        ' The head and sill measure fin coverage along X against the full window
                        ' width, with no short-side adjustment.
                        If HMullCore.Count > 0 Then
                            Dim dRemovedNailFinLengths As Single = 0
                            For Each oMull As Mull In HMullCore
                                Dim bHasCmnCheckTrack As Boolean = False
                                If oMull.MullType <> MullTypes.None Then bHasCmnCheckTrack = True
                                If bHasCmnCheckTrack Then
                                    Dim dPartialStartX As Single = oWindow.StartX : If oMull.StartX > oWindow.StartX Then dPartialStartX = oMull.StartX
                                    Dim dPartialEndX As Single = oWindow.EndX : If oMull.EndX < oWindow.EndX Then dPartialEndX = oMull.EndX
                                    If dPartialEndX - dPartialStartX > 0 Then dRemovedNailFinLengths += dPartialEndX - dPartialStartX
                                End If
                            Next
                            If dRemovedNailFinLengths > 0 Then
                                If CommonConstants.SinglesAreEqual(dRemovedNailFinLengths, oWindow.Width) Or dRemovedNailFinLengths > oWindow.Width Then
                                    sNailFinRemovalHead = "Remove"
                                Else
                                    sNailFinRemovalHead = "Partial Removal (" & dRemovedNailFinLengths & """)"
                                End If
                            End If
                        End If

                        If BMullCore.Count > 0 Then
                            Dim dRemovedNailFinLengths As Single = 0
                            For Each oMull As Mull In BMullCore
                                Dim bHasCmnCheckTrack As Boolean = False
                                If oMull.MullType <> MullTypes.None Then bHasCmnCheckTrack = True
                                If bHasCmnCheckTrack Then
                                    Dim dPartialStartX As Single = oWindow.StartX : If oMull.StartX > oWindow.StartX Then dPartialStartX = oMull.StartX
                                    Dim dPartialEndX As Single = oWindow.EndX : If oMull.EndX < oWindow.EndX Then dPartialEndX = oMull.EndX
                                    If dPartialEndX - dPartialStartX > 0 Then dRemovedNailFinLengths += dPartialEndX - dPartialStartX
                                End If
                            Next
                            If dRemovedNailFinLengths > 0 Then
                                If CommonConstants.SinglesAreEqual(dRemovedNailFinLengths, oWindow.Width) Or dRemovedNailFinLengths > oWindow.Width Then
                                    sNailFinRemovalSill = "Remove"
                                Else
                                    sNailFinRemovalSill = "Partial Removal (" & dRemovedNailFinLengths & """)"
                                End If
                            End If
                        End If


                    End If
                    ' These overrides run after the mull checks and in this order: a floor-sill
                    ' offset forces sill "Remove", and an exterior door then replaces it with
                    ' "N/A".
                    If ReturnFloorSillOffset > 0 Then sNailFinRemovalSill = "Remove"
                    If bExtDoor Then sNailFinRemovalSill = "N/A"
                    oUnit.Instructions.Add(New MultilevelBomInstruction("Nailfin Head", sNailFinRemovalHead))
                    oUnit.Instructions.Add(New MultilevelBomInstruction("Nailfin Sill", sNailFinRemovalSill))
                    oUnit.Instructions.Add(New MultilevelBomInstruction("Nailfin Left Side", sNailFinRemovalLSide))
                    oUnit.Instructions.Add(New MultilevelBomInstruction("Nailfin Right Side", sNailFinRemovalRSide))

                    ' sNailingFinRemoval is reset to "No" for each part. "Remove" maps to "Yes",
                    ' and text containing "Partial" maps to "Partial". "Removal" does not contain
                    ' "Remove", so "No Removal", a partial result and "N/A" give "No" before the
                    ' Partial check.
                    For Each oPart As MultilevelBomPart In oAssembly.Parts
                        Dim sNailingFinRemoval As String = "No"
                        If oPart.Description = "Sub Frame Head" Or oPart.Description.Contains("Exterior Nosing Head") Then
                            If sNailFinRemovalHead.Contains("Remove") Then sNailingFinRemoval = "Yes"
                            If sNailFinRemovalHead.Contains("Partial") Then sNailingFinRemoval = "Partial"
                            oPart.Instructions.Add(New MultilevelBomInstruction("Nailing Fin Removal", sNailingFinRemoval))
                        End If
                        If oPart.Description = "Sub Frame Sill" Or oPart.Description.Contains("Exterior Nosing Sill") Then
                            If sNailFinRemovalSill.Contains("Remove") Then sNailingFinRemoval = "Yes"
                            If sNailFinRemovalSill.Contains("Partial") Then sNailingFinRemoval = "Partial"
                            oPart.Instructions.Add(New MultilevelBomInstruction("Nailing Fin Removal", sNailingFinRemoval))
                        End If
                        If oPart.Description = "Sub Frame Left Side" Or oPart.Description.Contains("Exterior Nosing Left Side") Then
                            If sNailFinRemovalLSide.Contains("Remove") Then sNailingFinRemoval = "Yes"
                            If sNailFinRemovalLSide.Contains("Partial") Then sNailingFinRemoval = "Partial"
                            oPart.Instructions.Add(New MultilevelBomInstruction("Nailing Fin Removal", sNailingFinRemoval))
                        End If
                        If oPart.Description = "Sub Frame Right Side" Or oPart.Description.Contains("Exterior Nosing Right Side") Then
                            If sNailFinRemovalRSide.Contains("Remove") Then sNailingFinRemoval = "Yes"
                            If sNailFinRemovalRSide.Contains("Partial") Then sNailingFinRemoval = "Partial"
                            oPart.Instructions.Add(New MultilevelBomInstruction("Nailing Fin Removal", sNailingFinRemoval))
                        End If
                    Next
                End If

                ' Floor-sill routing is written whenever there is a floor-sill offset and the
                ' chosen floor-sill position mentions "Inswing", even when the unit is not a
                ' VistaLuxe 2 core.
                If ReturnFloorSillOffset > 0 Then
                    Dim sFloorSillPosition As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True)
                    If sFloorSillPosition.Contains("Inswing") Then oUnit.Instructions.Add(New MultilevelBomInstruction("Route for Floor Sill", "Yes"))
                End If

            End If
        End With
    End Sub

#End Region

End Class
