' Works out where the steel insert and its holes sit for one window beside a steel-reinforced wood
' mull, and returns the result in a new Milenix_SteelMullDetails_WindowInfo. It reads the jamb
' depth from the first window's wrapping. It then gathers the windows from the other surface list
' that overlap this window along the mull, and counts how many of them fall into certain window
' kinds. Next it picks the steel, tack hole and pin hole offsets from the window's series, type,
' model, frame thickness, jamb depth and mull orientation; some cases require every overlapping
' window to be of one kind. Last, it copies the tack and pin offsets into the mull hole and end
' slot fields and marks knee-wall steel with a negative offset as -999.
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.CommonLibrary
Partial Public Class BillOfMaterials_Wrapping

    Inherits VSAPKLibrary
#Region "**********************Milenix COMPONENT GEOMETRY AND BILL OF MATERIALS**********************"


#Region "WOOD MULL"
    ''' <summary>
    ''' This is a helper function that determines whether we should calculate the X location of the
    ''' Details based on Default or Other values.  (Door profile for Inswing/Outswing doors or Sliding
    ''' Door profile.
    ''' </summary>
    ''' <param name="DV"></param>
    ''' <returns></returns>
    ''' <remarks>Implements the "GRID" solution. For details see the document
    ''' "Document of Paradigm Logic for steel mull and pocket parts and Screw Position"</remarks>
    Private Function WoodMullComponentGeoBom_CreateSteelMullParts_GetDetailXLocation_PerWindow(ByVal DV As Milenix_SteelMullDetails_Variables, ByVal oWindow As AWindow) As Milenix_SteelMullDetails_WindowInfo

        ' Fields that no matching branch below assigns keep whatever a new
        ' Milenix_SteelMullDetails_WindowInfo holds, so unhandled series or window types come back
        ' with those values.
        Dim retVal As New Milenix_SteelMullDetails_WindowInfo()
        ' Both flags are set True here and are not changed anywhere in this method, so the mull
        ' hole and end slot copies at the end run on every call.
        Dim gblnAssignStandardTackholeAdjustment As Boolean = True
        Dim gblnAssignStandardEndSlotAdjustment As Boolean = True

        Dim strJambDepth As String = ""

        ' The jamb depth is read only when the mull has at least one window. It comes from the
        ' wrapping that owns the first window in DV.oWList_All, so every window of this mull is
        ' laid out with that one value.
        If (DV.oWList_All.Count > 0) Then
            'load frame thickness from steel parameter list.
            strJambDepth = CommonConstants.GetQuestionCurrentBackEndValue(CType(DV.oWList_All(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True)
        End If

        ' Later branches compare this number to thresholds such as 4.5625, 5.0625 and 6.0625 and
        ' subtract fixed amounts from it, so every depth-driven offset rests on this conversion.
        Dim sJambDepth As Single = CType(CommonConstants.Frac2Num(strJambDepth), Single)

        'INITIALIZE VARIABLES
        Dim blnIsBuiltSurfaceB As Boolean = False

        ' The flag is True when the window is in the SurfaceA list. It decides which list the
        ' overlap scan uses, and it is also tested in the horizontal-mull conditions further down.
        If DV.oWList_SurfaceA.Contains(oWindow) Then
            blnIsBuiltSurfaceB = True
        End If

        Dim oWListCurrentSurface As New WindowList
        Dim oWListOppositeSurface As New WindowList

        ' The scan takes SurfaceB when the window is in SurfaceA and SurfaceA otherwise, so the
        ' windows collected below come from the list other than the one holding this window (when
        ' the window is in SurfaceB).
        If (blnIsBuiltSurfaceB) Then
            oWListOppositeSurface.AddRange(DV.oWList_SurfaceB)
        Else
            oWListOppositeSurface.AddRange(DV.oWList_SurfaceA)
        End If

        'for B Surface, consider windows that are on same surface.
        For Each oW_OpposUnit As AWindow In oWListOppositeSurface
            Dim FloatOverlapDimension As Single = 0
            ' Overlap is the smaller of the two right ends minus the larger of the two left ends,
            ' with Min/Max making reversed start and end coordinates harmless. Example: this
            ' window spans X 0 to 36 and the other spans 30 to 60, so min(60,36) - max(30,0) = 6.
            ' If the orientation is neither horizontal nor vertical, the overlap stays 0 and no
            ' window is collected.
            If (DV.oMull.MullOrientation = MullOrientations.Horizontal) Then
                FloatOverlapDimension = Math.Min(Math.Max(oW_OpposUnit.StartX, oW_OpposUnit.EndX), Math.Max(oWindow.StartX, oWindow.EndX)) - Math.Max(Math.Min(oW_OpposUnit.StartX, oW_OpposUnit.EndX), Math.Min(oWindow.StartX, oWindow.EndX))
            ElseIf (DV.oMull.MullOrientation = MullOrientations.Vertical) Then
                FloatOverlapDimension = Math.Min(Math.Max(oW_OpposUnit.StartY, oW_OpposUnit.EndY), Math.Max(oWindow.StartY, oWindow.EndY)) - Math.Max(Math.Min(oW_OpposUnit.StartY, oW_OpposUnit.EndY), Math.Min(oWindow.StartY, oWindow.EndY))
            End If

            ' Windows that only touch at an edge (overlap 0, or within SinglesAreEqual tolerance
            ' of it) or do not meet at all (negative overlap) are left out. The Count of the
            ' resulting list is what the all-windows tests below compare against.
            If (Not CommonConstants.SinglesAreEqual(FloatOverlapDimension, 0) AndAlso FloatOverlapDimension > 0) Then
                oWListCurrentSurface.Add(oW_OpposUnit)
            End If
        Next

        ' Each pass of the loop below adds to at most one of these counters, because every
        ' category sits in a single If/ElseIf chain. So a counter equal to
        ' oWListCurrentSurface.Count means every overlapping window fell into that category. The
        ' tests also require the counter to be above 0, so an empty list (0 = 0) never matches.
        Dim intExteriorSlidingDoorTransomFTDirect As Integer = 0
        Dim intExterior_1_3_4_Inswing As Integer = 0, intExterior_1_3_4_Outswing As Integer = 0
        Dim intExterior_2_1_4_Inswing As Integer = 0, intExterior_2_1_4_Outswing As Integer = 0
        Dim intSinglesA_1MullWindowCrank As Integer = 0
        Dim intSinglesA_2MullWindowCrank As Integer = 0
        Dim intSinglesA_Double_1MullTransom As Integer = 0
        Dim intSinglesA_Triple_1MullTransom As Integer = 0
#Region "Only A Single Conditions for : Exterior Sliding Door Transom for buck unit/open unit"


        'The Profile depth for Unit does not change at all for these cases when Jamb Depth 5/8" or 7/8"  is selected
        Dim currentUnit As AWindow
        For Each currentUnit In oWListCurrentSurface
            Dim strUnitOperation As String = CommonConstants.GetQuestionCurrentBackEndValue(currentUnit, "Unit", "Operation", True)
            Dim strSidelitedOperation As String = CommonConstants.GetQuestionCurrentBackEndValue(currentUnit, "Unit", "Sidelite Operation", True)
            Dim strFTUnit As String = CommonConstants.GetQuestionCurrentBackEndValue(currentUnit, "Unit", "Frame Thickness", True)
            Dim strModel As String = CommonConstants.GetQuestionCurrentBackEndValue(currentUnit, "Unit", "Model", True)
            Dim strFrameType As String = CommonConstants.GetQuestionCurrentBackEndValue(currentUnit, "Unit", "Frame Type", True)

            ' Counting happens only for Ultra Series windows and complementary VistaLuxe windows.
            ' The Heritage branches later do not read any counter.
            If ((currentUnit.SeriesName = "Ultra Series") Or (currentUnit.SeriesName = "VistaLuxe Collection" And CC_IsComplementaryProducts(currentUnit))) Then

                If (CC_IsSlidingDoor(currentUnit)) Then

                    ' Only sliding doors with a 1 3/4" frame thickness are counted. The
                    ' crank/push-out branch below uses this counter to decide whether every
                    ' overlapping window is such a door.
                    If (strFTUnit = "1 3/4""") Then
                        intExteriorSlidingDoorTransomFTDirect += 1
                    Else
                        'For 2.25
                    End If

                ElseIf (CC_IsExteriorDoor(currentUnit)) Then
                    ' Inswing doors with a direct-set fixed sidelite are not counted. Other
                    ' inswing and outswing doors are split by frame thickness, and any thickness
                    ' other than 1 3/4" or 2 1/4" is ignored.
                    If (strUnitOperation = "Inswing") Then
                        'Sidelite Operation = Direct Set

                        If (strSidelitedOperation = "Fixed - Direct Set") Then
                            'Do nothing -no need to assign number for these sidelites
                        ElseIf (strFTUnit = "1 3/4""") Then
                            intExterior_1_3_4_Inswing += 1

                        ElseIf (strFTUnit = "2 1/4""") Then
                            intExterior_2_1_4_Inswing += 1
                        Else
                            'no action needed
                        End If
                    ElseIf (strUnitOperation = "Outswing") Then
                        If (strFTUnit = "1 3/4""") Then
                            intExterior_1_3_4_Outswing += 1
                        ElseIf (strFTUnit = "2 1/4""") Then
                            intExterior_2_1_4_Outswing += 1
                        Else
                            'no action needed
                        End If
                    Else
                        'no action needed
                    End If
                ElseIf (CC_IsSlidingDoorTransom(currentUnit) Or CC_IsSwingingDoorTransom(currentUnit) Or CC_IsCasementAwningTransom(currentUnit) Or CC_IsCasement(currentUnit) Or CC_IsAwning(currentUnit) Or CC_IsCasementAwningPicture(currentUnit) Or CC_IsFrenchCasement(currentUnit) Or CC_IsCasementBow(currentUnit) Or CC_IsCasementBay(currentUnit)) Then
                    ' Contains is used, so any model text that includes "Crank Out" or "Push Out"
                    ' counts. The inswing, outswing and crank/push-out branches below need this
                    ' counter to equal the list count.
                    If (strModel.Contains("Crank Out") Or strModel.Contains("Push Out")) Then
                        intSinglesA_1MullWindowCrank += 1
                    ElseIf (strModel = "Match Sliding Door Profile") Then
                        'Do Nothing - already considered for Exterior Sliding Doors
                    ElseIf (strModel = "Match Outswing Door Profile") Then
                        intSinglesA_2MullWindowCrank += 1
                    ElseIf (strModel = "Match Traditional Profile") Then
                        ' These values are written straight into the result while scanning
                        ' overlapping windows, before the target window is examined. Any later
                        ' branch that assigns the same fields overwrites them, so they last only
                        ' when the target window's branch sets nothing.
                        retVal.SteelOffset = CSng(1 / 16)
                        retVal.TackHoleOffset = CSng(2 + 13 / 16)
                        retVal.PinHoleOffset = CSng(2 + 13 / 64)
                    ElseIf (strModel = "Match Inswing Door Profile") Then
                        If (strFTUnit = "1 3/4""") Then
                        ElseIf (strFTUnit = "2 1/4""") Then
                        End If
                    Else
                        'this is other type
                    End If
                ElseIf (CC_IsSingleSliding(currentUnit) Or CC_IsDoubleSliding(currentUnit) Or CC_IsTripleSliding(currentUnit) Or CC_IsQuadSliding(currentUnit)) Then
                    'Do nothing
                ElseIf (CC_IsDoubleHung(currentUnit) Or CC_IsSingleHung(currentUnit)) Then
                    'Special Series Cases
                    'If model is Sterling then profile depth is 13/16", and if model is Majesta, then it is 15/16"
                    'However, there is super condition in case Sterling profile
                    If (strModel.Contains("Sterling")) Then
                        ' Sterling hung windows are counted here, but this counter is read by the
                        ' double/single hung transom branch below, not by the Sterling branch.
                        intSinglesA_Double_1MullTransom += 1
                    ElseIf (strModel.Contains("Majesta")) Then
                        'Do nothing-15/16" is default
                    End If
                ElseIf (CC_IsDoubleSingleHungStudio(currentUnit)) Then
                    'Do nothing-15/16" is default
                ElseIf (CC_IsDoubleSingleHungTransom(currentUnit)) Then
                    ' Hung transoms are counted here, and this counter is read by the Sterling
                    ' hung branch below.
                    intSinglesA_Triple_1MullTransom += 1
                ElseIf (CC_IsTiltTurn(currentUnit)) Then
                    'Do Nothing
                Else
                    'Other type of window
                End If

            End If
        Next

#End Region

#Region "X Location of Unique Condition"
        ' Everything from here to the end of the region depends on the target window. When it is
        ' Nothing, the result keeps only what the scan loop may have set.
        If oWindow IsNot Nothing Then
            'Get the Fixed-Unit ProfileWithPrefix
            Dim sFUnit_Operation As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)
            Dim sFUnit_SideliteOperation As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation", True)
            Dim sFUnit_FrameThickness As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True)
            Dim sFUnit_Model As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
            Dim sFUnit_FrameType As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True)
            Dim sFUnit_CladProfile As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile", True)
            ' The prefixed profile code is compared to "WDH134" in two Heritage branches below.
            Dim sFrameType As String = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oWindow)

            ' Non-complementary VistaLuxe windows get one fixed set of offsets plus steel
            ' overrides. None of the overlap counters is used in this branch.
            If ((oWindow.SeriesName = "VistaLuxe Collection") And (Not CC_IsComplementaryProducts(oWindow))) Then
                Dim strInteriorMullCasing As String = ""
                Dim question As ExtensibleMullQuestion = DV.oMull.QuestionsForSelectedOption("Interior Mull Casing")
                If (Not question Is Nothing AndAlso question.Visible AndAlso Not question.CurrentAnswer Is Nothing AndAlso question.CurrentAnswer.Visible) Then
                    strInteriorMullCasing = question.CurrentAnswer.DisplayName
                End If
                ' Stripping the wrapper text turns a display name such as Standard (9/16") into
                ' 9/16", which is the form the comparison below checks. A hidden question or
                ' answer leaves the string empty, so that comparison fails.
                strInteriorMullCasing = Replace(strInteriorMullCasing, "Standard (", "")
                strInteriorMullCasing = Replace(strInteriorMullCasing, ")", "")

                ' These are the base values. The chain below changes only SteelOffset, and the
                ' earlier flags win: the 218 heavy panel takes priority over the 134 heavy panel,
                ' which takes priority over knee wall, which takes priority over the 9/16" casing
                ' on a 3.5 mull depth.
                retVal.SteelOffset = CSng(-11 / 32)
                retVal.TackHoleOffset = CSng(1 + 27 / 32)
                retVal.PinHoleOffset = CSng(1 + 31 / 64)

                If (DV.bIsSteelForHeavyPanel218) Then
                    retVal.SteelOffset = CSng(7 / 16) 'make it 7/16
                ElseIf (DV.bIsSteelForHeavyPanel134) Then
                    retVal.SteelOffset = CSng(1 / 16) 'Heavy 1"
                ElseIf (DV.bIsKneeWall) Then
                    retVal.SteelOffset = CSng(1 / 16) 'Heavy 1"
                ElseIf (strInteriorMullCasing = "9/16""" And DV.sMullDepth = 3.5) Then
                    retVal.SteelOffset = CSng(-7 / 16)
                End If
            ElseIf ((oWindow.SeriesName = "Ultra Series") Or (oWindow.SeriesName = "VistaLuxe Collection" And CC_IsComplementaryProducts(oWindow))) Then


                ' For Ultra and complementary VistaLuxe windows, the block runs from here to the
                ' nail-fin check. Many branches set the same three values 1/16, 2 13/16 and 2
                ' 13/64, which is the common result in this block.
                If (CC_IsSlidingDoor(oWindow)) Then
                    retVal.SteelOffset = CSng(1 / 16)
                    retVal.TackHoleOffset = CSng(2 + 13 / 16)
                    retVal.PinHoleOffset = CSng(2 + 13 / 64)

                ElseIf (CC_IsExteriorDoor(oWindow)) Then
                    'Special  Condition within the left
                    If (sFUnit_Operation = "Inswing") Then
                        ' Inswing doors change the result only on a vertical mull. On a horizontal
                        ' mull, the inswing door keeps whatever the result already held.
                        If (DV.oMull.MullOrientation = MullOrientations.Vertical) Then
                            'No Change 7/16" to 2-1/2"

                            If (sFUnit_SideliteOperation = "Fixed - Direct Set") Then
                                retVal.SteelOffset = CSng(1 / 16)
                                retVal.TackHoleOffset = CSng(3 + 31 / 32)
                                retVal.PinHoleOffset = CSng(2 + 13 / 64)
                            ElseIf (sFUnit_FrameThickness = "1 3/4""" And sJambDepth >= 4.5625) Then
                                ' The short steel position applies only when the jamb is 6.0625 or
                                ' less and every overlapping window is a crank-out or push-out
                                ' unit. A deeper jamb always uses the formula below, even when
                                ' every overlapping window is a crank.
                                If sJambDepth <= 6.0625 And intSinglesA_1MullWindowCrank > 0 And intSinglesA_1MullWindowCrank = oWListCurrentSurface.Count Then
                                    retVal.SteelOffset = CSng(-9 / 16)
                                    retVal.TackHoleOffset = CSng(1 + 15 / 16)
                                    retVal.PinHoleOffset = CSng(1 + 37 / 64)

                                    If (DV.bIsKneeWall) Then
                                        retVal.SteelOffset = CSng(1 / 16)
                                    End If
                                Else
                                    ' The offsets grow with jamb depth. At 4.5625 they are 0.0625,
                                    ' 2.8125 and 2.203125, which equals the common 1/16, 2 13/16
                                    ' and 2 13/64. At 5.0625 they are 0.5625, 3.3125 and 2.703125.
                                    retVal.SteelOffset = CSng(sJambDepth - 4.5)
                                    retVal.TackHoleOffset = CSng(sJambDepth - 1.75)
                                    retVal.PinHoleOffset = CSng(sJambDepth - 2.359375)
                                End If
                            ElseIf (sFUnit_FrameThickness = "2 1/4""" And sJambDepth >= 5.0625) Then
                                If sJambDepth <= 6.5625 And intSinglesA_1MullWindowCrank > 0 And intSinglesA_1MullWindowCrank = oWListCurrentSurface.Count Then
                                    retVal.SteelOffset = CSng(-9 / 16)
                                    retVal.TackHoleOffset = CSng(1 + 15 / 16)
                                    retVal.PinHoleOffset = CSng(1 + 37 / 64)

                                    If (DV.bIsKneeWall) Then
                                        retVal.SteelOffset = CSng(1 / 16)
                                    End If
                                Else
                                    ' At the 5.0625 threshold this gives 0.0625, 2.8125 and
                                    ' 2.203125, the same values the 1 3/4" formula gives at
                                    ' 4.5625.
                                    retVal.SteelOffset = sJambDepth - 5
                                    retVal.TackHoleOffset = CSng(sJambDepth - 2.25)
                                    retVal.PinHoleOffset = CSng(sJambDepth - 2.859375)
                                End If
                            End If
                        End If
                    ElseIf (sFUnit_Operation = "Outswing") Then
                        ' Outswing doors take the short steel position only when every overlapping
                        ' window is a crank-out or push-out unit. On a knee wall the steel is
                        ' moved to 1/16 so the knee-wall check at the end does not drop it.
                        If (intSinglesA_1MullWindowCrank > 0 And intSinglesA_1MullWindowCrank = oWListCurrentSurface.Count) Then
                            retVal.SteelOffset = CSng(-9 / 16)
                            retVal.TackHoleOffset = CSng(1 + 15 / 16)
                            retVal.PinHoleOffset = CSng(1 + 37 / 64)
                            If (DV.bIsKneeWall) Then
                                retVal.SteelOffset = CSng(1 / 16)
                            End If
                        Else
                            retVal.SteelOffset = CSng(1 / 16)
                            retVal.TackHoleOffset = CSng(2 + 13 / 16)
                            retVal.PinHoleOffset = CSng(2 + 13 / 64)
                        End If
                    End If
                ElseIf (CC_IsSlidingDoorTransom(oWindow) Or CC_IsSwingingDoorTransom(oWindow) Or CC_IsCasementAwningTransom(oWindow) Or CC_IsCasement(oWindow) Or CC_IsAwning(oWindow) Or CC_IsCasementAwningPicture(oWindow) Or CC_IsFrenchCasement(oWindow) Or CC_IsCasementBow(oWindow) Or CC_IsCasementBay(oWindow)) Then
                    ' Crank-out and push-out units return to the common values only when every
                    ' overlapping window is a 1 3/4" sliding door, on a vertical mull or on a
                    ' horizontal mull whose window is not in SurfaceA. Otherwise they use -9/16, 1
                    ' 15/16 and 1 37/64, with the knee-wall steel override.
                    If (sFUnit_Model.Contains("Crank Out") Or sFUnit_Model.Contains("Push Out")) Then
                        ''special conditions here
                        If (((DV.oMull.MullOrientation = MullOrientations.Horizontal And blnIsBuiltSurfaceB = False) Or (DV.oMull.MullOrientation = MullOrientations.Vertical)) And intExteriorSlidingDoorTransomFTDirect > 0 And intExteriorSlidingDoorTransomFTDirect = oWListCurrentSurface.Count) Then
                            'DOOR is on B surface
                            retVal.SteelOffset = CSng(1 / 16)
                            retVal.TackHoleOffset = CSng(2 + 13 / 16)
                            retVal.PinHoleOffset = CSng(2 + 13 / 64)
                        Else
                            retVal.SteelOffset = CSng(-9 / 16)
                            retVal.TackHoleOffset = CSng(1 + 15 / 16)
                            retVal.PinHoleOffset = CSng(1 + 37 / 64)

                            If (DV.bIsKneeWall) Then
                                'Knee wall revision
                                retVal.SteelOffset = CSng(1 / 16)
                            End If
                        End If
                    ElseIf (sFUnit_Model = "Match Sliding Door Profile") Then
                        retVal.SteelOffset = CSng(1 / 16)
                        retVal.TackHoleOffset = CSng(2 + 13 / 16)
                        retVal.PinHoleOffset = CSng(2 + 13 / 64)
                    ElseIf (sFUnit_Model = "Match Outswing Door Profile") Then
                        retVal.SteelOffset = CSng(1 / 16)
                        retVal.TackHoleOffset = CSng(2 + 13 / 16)
                        retVal.PinHoleOffset = CSng(2 + 13 / 64)
                    ElseIf (sFUnit_Model = "Match Traditional Profile") Then
                        retVal.SteelOffset = CSng(1 / 16)
                        retVal.TackHoleOffset = CSng(2 + 13 / 16)
                        retVal.PinHoleOffset = CSng(2 + 13 / 64)
                    ElseIf (sFUnit_Model = "Match Inswing Door Profile") Then
                        ' Inswing-matched profiles use the same jamb-depth formulas as inswing
                        ' doors, but with no crank check and no mull-orientation check. Below the
                        ' thresholds, nothing changes.
                        If (sFUnit_FrameThickness = "1 3/4""" And sJambDepth >= 4.5625) Then
                            retVal.SteelOffset = CSng(sJambDepth - 4.5)
                            retVal.TackHoleOffset = CSng(sJambDepth - 1.75)
                            retVal.PinHoleOffset = CSng(sJambDepth - 2.359375)
                        ElseIf (sFUnit_FrameThickness = "2 1/4""" And sJambDepth >= 5.0625) Then
                            retVal.SteelOffset = sJambDepth - 5
                            retVal.TackHoleOffset = CSng(sJambDepth - 2.25)
                            retVal.PinHoleOffset = CSng(sJambDepth - 2.859375)
                        End If
                    End If

                ElseIf (CC_IsSingleSliding(oWindow) Or CC_IsDoubleSliding(oWindow) Or CC_IsTripleSliding(oWindow) Or CC_IsQuadSliding(oWindow)) Then
                    ' Sliding windows change the result only when the jamb is exactly 4.5625 and
                    ' the mull is vertical. This exact comparison works here because 4.5625 is
                    ' representable exactly as a Single.
                    If (sJambDepth = 4.5625 AndAlso DV.oMull.MullOrientation = MullOrientations.Vertical) Then
                        retVal.SteelOffset = CSng(1 / 16)
                        retVal.TackHoleOffset = CSng(2 + 13 / 16)
                        retVal.PinHoleOffset = CSng(2 + 13 / 64)
                    End If
                ElseIf (CC_IsDoubleHung(oWindow) Or CC_IsSingleHung(oWindow)) Then
                    If (sFUnit_Model.Contains("Sterling")) Then
                        ' The first case needs a horizontal mull, the window in SurfaceA, every
                        ' overlapping window a hung transom, and a 4.5625 jamb; it gives a shorter
                        ' tack hole, 1 15/16. A horizontal mull that misses these conditions
                        ' leaves the result unchanged.
                        If (DV.oMull.MullOrientation = MullOrientations.Horizontal And blnIsBuiltSurfaceB And intSinglesA_Triple_1MullTransom > 0 And intSinglesA_Triple_1MullTransom = oWListCurrentSurface.Count And sJambDepth = 4.5625) Then 'assume A surface
                            retVal.SteelOffset = CSng(1 / 16)
                            retVal.TackHoleOffset = CSng(1 + 15 / 16)
                            retVal.PinHoleOffset = CSng(2 + 13 / 64)
                        ElseIf (DV.oMull.MullOrientation = MullOrientations.Vertical And intSinglesA_Triple_1MullTransom > 0 And intSinglesA_Triple_1MullTransom = oWListCurrentSurface.Count And sJambDepth = 4.5625) Then
                            retVal.SteelOffset = CSng(1 / 16)
                            retVal.TackHoleOffset = CSng(2 + 13 / 16)
                            retVal.PinHoleOffset = CSng(2 + 13 / 64)
                        ElseIf (DV.oMull.MullOrientation = MullOrientations.Vertical) Then
                            retVal.SteelOffset = CSng(1 / 16)
                            retVal.TackHoleOffset = CSng(2 + 13 / 16)
                            retVal.PinHoleOffset = CSng(2 + 13 / 64)
                        End If
                    ElseIf (sFUnit_Model.Contains("Majesta")) Then
                        If (DV.oMull.MullOrientation = MullOrientations.Vertical) Then
                            retVal.SteelOffset = CSng(1 / 16)
                            retVal.TackHoleOffset = CSng(2 + 1 / 16)
                            retVal.PinHoleOffset = CSng(2 + 13 / 64)
                        End If
                    End If
                ElseIf (CC_IsDoubleSingleHungStudio(oWindow)) Then

                ElseIf (CC_IsDoubleSingleHungTransom(oWindow)) Then
                    ' This mirrors the Sterling branch, but reads the Sterling counter and
                    ' requires the window not to be in SurfaceA. The final Else means every hung
                    ' transom receives the common values.
                    If (DV.oMull.MullOrientation = MullOrientations.Horizontal And blnIsBuiltSurfaceB = False And intSinglesA_Double_1MullTransom > 0 And intSinglesA_Double_1MullTransom = oWListCurrentSurface.Count And sJambDepth = 4.5625) Then 'assume A surface
                        retVal.SteelOffset = CSng(1 / 16)
                        retVal.TackHoleOffset = CSng(1 + 15 / 16)
                        retVal.PinHoleOffset = CSng(2 + 13 / 64)
                    ElseIf (DV.oMull.MullOrientation = MullOrientations.Vertical And intSinglesA_Double_1MullTransom > 0 And intSinglesA_Double_1MullTransom = oWListCurrentSurface.Count And sJambDepth = 4.5625) Then
                        retVal.SteelOffset = CSng(1 / 16)
                        retVal.TackHoleOffset = CSng(2 + 13 / 16)
                        retVal.PinHoleOffset = CSng(2 + 13 / 64)
                    Else
                        retVal.SteelOffset = CSng(1 / 16)
                        retVal.TackHoleOffset = CSng(2 + 13 / 16)
                        retVal.PinHoleOffset = CSng(2 + 13 / 64)
                    End If
                ElseIf (CC_IsTiltTurn(oWindow)) Then
                    If (DV.oMull.MullOrientation = MullOrientations.Vertical) Then
                        retVal.SteelOffset = CSng(1 / 16)
                        retVal.TackHoleOffset = CSng(2 + 13 / 16)
                        retVal.PinHoleOffset = CSng(2 + 13 / 64)
                    End If
                Else
                    'Other type window
                End If

                ' This check runs after every Ultra/complementary branch, so for matched nail fin
                ' units its -999 steel offset replaces any value set above.
                If (CC_IsVistaLuxeComplementaryWithMatchedNailFin(oWindow)) Then
                    retVal.SteelOffset = -999
                End If

            ElseIf (oWindow.SeriesName = "Classic Series") Or (oWindow.SeriesName = "Heritage Series" And sFUnit_CladProfile = "Yes") Then
                'Do Nothing
            ElseIf (oWindow.SeriesName = "Heritage Series") Then

                ' This branch is reached only for Heritage Series windows whose Clad Profile
                ' answer is not "Yes", because the previous ElseIf takes Classic Series windows
                ' and clad Heritage windows and leaves them unchanged.
                If (CC_IsSlidingDoor(oWindow)) Then
                    'Do Nothing  7/16" to 2-1/2"
                ElseIf (CC_IsExteriorDoor(oWindow)) Then
                    ' Heritage exterior doors change the result only on a vertical mull. Inswing
                    ' doors use jamb-depth formulas, and outswing doors use exact-depth cases.
                    If (DV.oMull.MullOrientation = MullOrientations.Vertical) Then
                        If (sFUnit_Operation = "Inswing") Then
                            If (sFUnit_FrameThickness = "1 3/4""" And sJambDepth >= 4.5625) Then
                                retVal.SteelOffset = CSng(sJambDepth - 4.5)
                                retVal.TackHoleOffset = CSng(sJambDepth - 1.75)
                                retVal.PinHoleOffset = CSng(sJambDepth - 2.359375)
                            ElseIf (sFUnit_FrameThickness = "2 1/4""" And sJambDepth >= 5.25) Then
                                retVal.SteelOffset = CSng(sJambDepth - 5.1875)
                                retVal.TackHoleOffset = CSng(sJambDepth - 2.4375)
                                retVal.PinHoleOffset = CSng(sJambDepth - 3.046875)
                            End If
                        ElseIf (sFUnit_Operation = "Outswing") Then
                            If (sFUnit_FrameThickness = "1 3/4""") Then
                                ' Select Case matches only an exact jamb depth of 4.5625. Any
                                ' other depth keeps the current result.
                                Select Case sJambDepth
                                    'Profile Depth is 1-3/4" and 4-9/16" --> default value 1/16"
                                    Case 4.5625F
                                        retVal.SteelOffset = CSng(1 / 16)
                                        retVal.TackHoleOffset = CSng(2 + 13 / 16)
                                        retVal.PinHoleOffset = CSng(2 + 13 / 64)
                                    Case Else
                                        'do nothing
                                End Select

                            ElseIf (sFUnit_FrameThickness = "2 1/4""") Then
                                Select Case sJambDepth
                                    ' Only a jamb depth of exactly 5.0625 matches. It moves the
                                    ' steel to 9/16, the tack hole to 3 5/16 and the pin hole to 2
                                    ' 45/64, each 0.5 more than the common values.
                                    Case 5.0625F
                                        retVal.SteelOffset = CSng(9 / 16)
                                        retVal.TackHoleOffset = CSng(3 + 5 / 16)
                                        retVal.PinHoleOffset = CSng(2 + 45 / 64)
                                    Case Else
                                        'do nothing
                                End Select
                            End If
                        End If
                    End If

                ElseIf (CC_IsSlidingDoorTransom(oWindow) Or CC_IsSwingingDoorTransom(oWindow) Or CC_IsCasementAwningTransom(oWindow) Or CC_IsCasement(oWindow) Or CC_IsAwning(oWindow) Or CC_IsCasementAwningPicture(oWindow) Or CC_IsFrenchCasement(oWindow) Or CC_IsCasementBow(oWindow) Or CC_IsCasementBay(oWindow)) Then
                    If (sFUnit_Model.Contains("Crank Out") Or sFUnit_Model.Contains("Push Out")) Then
                        ' Heritage crank-out and push-out units get steel 0, tack 2 1/2 and pin 2
                        ' 9/64, except when the frame type contains "Direct" and the mull is
                        ' horizontal. In that case the result is left unchanged.
                        If Not (sFUnit_FrameType.Contains("Direct") And DV.oMull.MullOrientation = MullOrientations.Horizontal) Then
                            retVal.SteelOffset = 0
                            retVal.TackHoleOffset = CSng(2 + 1 / 2)
                            retVal.PinHoleOffset = CSng(2 + 9 / 64)
                        End If
                    ElseIf (sFUnit_Model = "Match Sliding Door Profile") Then
                        'Do nothing 7/16" to 2-1/2"
                    ElseIf (sFUnit_Model = "Match Outswing Door Profile") Then
                        retVal.SteelOffset = CSng(5 / 8)
                        retVal.TackHoleOffset = CSng(2 + 13 / 16)
                        retVal.PinHoleOffset = CSng(2 + 13 / 64)
                    ElseIf (sFUnit_Model = "Match Traditional Profile") Then
                        'New requirement for steel profile depth 1-3/4
                        If (sFrameType = "WDH134" AndAlso sJambDepth = 4.5625) Then
                            ' This branch applies only to the WDH134 profile code at a jamb depth
                            ' of exactly 4.5625. Every other Heritage traditional-matched unit is
                            ' left unchanged.
                            retVal.SteelOffset = CSng(1 / 16)
                            retVal.TackHoleOffset = CSng(2 + 13 / 16)
                            retVal.PinHoleOffset = CSng(2 + 13 / 64)
                        End If
                    End If
                ElseIf (CC_IsSingleSliding(oWindow) Or CC_IsDoubleSliding(oWindow) Or CC_IsTripleSliding(oWindow) Or CC_IsQuadSliding(oWindow)) Then
                    ' Heritage sliding windows use a tack hole of 1 9/16, unlike the 2 13/16 that
                    ' Ultra sliding windows get under the same depth and orientation test.
                    If (sJambDepth = 4.5625 AndAlso DV.oMull.MullOrientation = MullOrientations.Vertical) Then
                        retVal.SteelOffset = CSng(1 / 16)
                        retVal.TackHoleOffset = CSng(1 + 9 / 16)
                        retVal.PinHoleOffset = CSng(2 + 13 / 64)
                    End If
                ElseIf (CC_IsDoubleHung(oWindow) Or CC_IsSingleHung(oWindow)) Then
                    If (sFUnit_Model.Contains("Sterling")) Then
                        If (sJambDepth = 4.5625 AndAlso DV.oMull.MullOrientation = MullOrientations.Vertical) Then
                            retVal.SteelOffset = CSng(5 / 8)
                            retVal.TackHoleOffset = CSng(2 + 13 / 16)
                            retVal.PinHoleOffset = CSng(2 + 13 / 64)
                        End If

                    End If
                ElseIf (CC_IsDoubleSingleHungStudio(oWindow)) Then
                    If (sFUnit_Model.Contains("Sterling")) Then
                        If (sJambDepth = 4.5625 AndAlso DV.oMull.MullOrientation = MullOrientations.Vertical) Then
                            retVal.SteelOffset = CSng(5 / 8)
                            retVal.TackHoleOffset = CSng(3 + 9 / 16)
                            retVal.PinHoleOffset = CSng(2 + 13 / 64)
                        End If

                    End If
                ElseIf (CC_IsDoubleSingleHungTransom(oWindow)) Then
                    If (sFrameType = "WDH134" AndAlso sJambDepth = 4.5625) Then
                        retVal.SteelOffset = CSng(1 / 16)
                        retVal.TackHoleOffset = CSng(2 + 13 / 16)
                        retVal.PinHoleOffset = CSng(2 + 13 / 64)
                    End If
                Else
                    'nothing
                End If

            End If
        End If

#End Region

#Region "EndSlot, TACKHOLE and HOLE OFFSET DISTANCE"
        ' The mull hole is always placed at the tack hole offset, and the end slot at the pin hole
        ' offset. These copies come after every branch above, so they pick up the final values.
        If (gblnAssignStandardTackholeAdjustment) Then
            retVal.MullHoleOffset = retVal.TackHoleOffset
        End If

        If (gblnAssignStandardEndSlotAdjustment) Then
            retVal.EndSlotOffset = retVal.PinHoleOffset
        End If

        ' A knee wall with any negative steel offset, including a -999 already set for matched
        ' nail fins, ends at -999, marked "no steel piece". Branches that want steel on a knee
        ' wall set it to 1/16 beforehand to avoid this.
        If (DV.bIsKneeWall And retVal.SteelOffset < 0) Then
            retVal.SteelOffset = -999 'no steel piece
        End If

#End Region
        Return retVal
    End Function

#End Region
#End Region
End Class
