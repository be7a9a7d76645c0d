' Works out a trim group code for the units sharing one sub-mull group, and returns it as a
' string. The function first reads several "Casing-Jambs-Trim" answers from the source wrapping.
' It then makes two passes over the group's units: one sets series flags, and the other sets
' product and option flags from each unit's answers. A long ordered If/ElseIf chain picks a base
' code, and it splits into no-door, tilt-and-turn and door branches. Later blocks then overwrite
' or extend that code in a fixed order: the stucco suffix, Teutonic, Forgent, inswing exterior
' door, VistaLuxe without doors, and steel stiffener mulls. Where these blocks conflict, the one
' that runs last wins.
Partial Public Class WrappingQuestionFiltering_Casing : Inherits WeltaRia.VSAPKLibrary

#Region "Get Subcategory Default Options"
    '**********************************************************************************************************************************
    '   Routines that dynamically determines the default options for the various subcategories
    '**********************************************************************************************************************************
#Region "Casing-Jambs-Trim Subcategory Routines"

    ''' <summary>
    ''' SourceWrap supplies only the wrapping-level trim answers, and oSMG supplies the units (WIDs)
    ''' and the Mulls that every flag is built from. The series loop must finish before the answer
    ''' loop, because the answer loop already tests bHasVistaLuxe, bHasUltra, bHasHeritage and
    ''' bHasClassic for the whole group.
    ''' </summary>
    Private Function GetJambDepthGroupID(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup) As String
        ' Every branch of the main If/ElseIf chain below assigns this, ending in "??" when no rule
        ' matches, so the value returned is never the empty start value.
        Dim TrimGroupID As String = ""
        ' These seven wrapping-level answers are read once, not per unit, and are only tested
        ' after both loops, in the main chain and the override blocks.
        Dim strPrepForInstallation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Prep for Installation", True, "")

        Dim strInstallationPrep As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Installation Prep", True, "")

        Dim strExteriorCasing_Accessories As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")

        Dim strReplacementPrep As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Replacement Prep", True, "")

        ' The floor sill answer is not only about trim: after the loops it can force bHasDoor and
        ' can set the inswing, outswing and thick-frame flags.
        Dim strFloorSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True, "")

        Dim strCasingStops As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Casing Stops", True, "")

        Dim strGrooveFiller As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Frame Groove Filler", True, "")


        ' Every flag starts False and is only ever set to True, never reset, so each one means
        ' that at least one unit in the group matched, not that the last unit did.
        Dim bHasDoor As Boolean = False
        Dim bHasExteriorNewWorld As Boolean = False
        Dim bHasExterior As Boolean = False
        Dim bHasVivante As Boolean = False
        Dim bHasHeritage As Boolean = False
        Dim bHasClassic As Boolean = False
        Dim bHasUltra As Boolean = False
        Dim bHasLatitude As Boolean = False
        Dim bHasWindquest As Boolean = False
        Dim bHasAdvantage As Boolean = False
        Dim bHasTeutonic As Boolean = False
        Dim bHasForgent As Boolean = False
        Dim bForgent1_0 As Boolean = False
        Dim bForgent2_0 As Boolean = False
        Dim bHasVistaLuxe As Boolean = False
        Dim bVistaLuxeDirectSet As Boolean = False
        Dim bVistaLuxeAL As Boolean = False
        'MP-860 Oversized VL Sterling XL Frames and Sashes
        Dim bHasOversizedXLVLSterling As Boolean = False
        Dim bHasOldWorld As Boolean = False
        Dim bHasMajesta As Boolean = False
        Dim bHasXLVLSterling As Boolean = False

        Dim bHasInswingCasement As Boolean = False
        Dim bHasInswingFrenchCasement As Boolean = False
        Dim bHasCasement As Boolean = False
        Dim bHasAwning As Boolean = False
        Dim bHasCasementCAP As Boolean = False
        Dim bHasCasementTransoms As Boolean = False
        Dim bHasFrenchCasement As Boolean = False
        Dim bHasTiltTurn As Boolean = False
        Dim bHasCasementBay As Boolean = False
        Dim bHasCasementBow As Boolean = False
        Dim bHasDoubleHung As Boolean = False
        Dim bHasDoubleHungStudio As Boolean = False
        Dim bHasDoubleHungTransom As Boolean = False
        Dim bHasDoubleHungBay As Boolean = False
        Dim bHasPocketWindow As Boolean = False
        Dim bHasDoubleSlider As Boolean = False
        Dim bHasTripleSlider As Boolean = False
        Dim bHasSingleHung As Boolean = False
        Dim bHasSingleHungStudio As Boolean = False
        Dim bHasSingleHungTransom As Boolean = False
        Dim bHasSingleHungBay As Boolean = False
        Dim bHasSingleSlider As Boolean = False
        Dim bHasPictureSlider As Boolean = False
        Dim bSingleSliding As Boolean = False
        Dim bDoubleSliding As Boolean = False
        Dim bTripleSliding As Boolean = False
        Dim bQuadSliding As Boolean = False
        Dim bHasBasement As Boolean = False
        Dim bHasExtDoor As Boolean = False
        Dim bHasSwingingDoorTransom As Boolean = False
        Dim bHasSlidingDoor As Boolean = False
        Dim bHasSlidingTransom As Boolean = False

        'Flags for the different products so that we can return the group ID Pattern below (similar to the VB6 code)
        Dim bHasBay As Boolean = False
        Dim bHasCasementOutswings As Boolean = False
        Dim bIsPicture As Boolean = False
        Dim bHasInswing As Boolean = False
        Dim bHasOutswing As Boolean = False
        Dim bHasFoldingDoor As Boolean = False
        Dim bHasThickFrame As Boolean = False
        Dim bHasFiberglass As Boolean = False
        Dim bHasSteel As Boolean = False
        Dim bHasLinealExtensionJambs As Boolean = False
        Dim bHasVLCasementAwning As Boolean = False
        Dim bHasEXTS As Boolean = False
        Dim bHasBasementUnit As Boolean = False
        Dim bFSCExteriorDoor As Boolean = False
        Dim bFSCSlidingDoor As Boolean = False
        Dim bFSCSlidingDoorTransom As Boolean = False
        Dim bVLSeriesAndVNComplementary As Boolean = False
        Dim bVSeriesAndVNComplementary As Boolean = False
        Dim bUserOnDevServer As Boolean = False
        Dim bSwingingTransomSashSet As Boolean = False
        Dim bSlidingTransomSashSet As Boolean = False
        Dim bForgentCasementAwningDirectSet As Boolean = False
        Dim bForgentGlastra As Boolean = False
        Dim bPVTLP As Boolean = False
        Dim bVSeriesAndVNComplementaryWInswingDoorSurrounded As Boolean = False

        ' These strings are overwritten for each unit in the answer loop, so after it they hold
        ' the last unit's answers only. For example, with unit 0 "EP Crank Out" and unit 1 without
        ' "EP", every later strUnit test sees only unit 1's value.
        Dim strUnit As String = ""
        Dim sCladProfile As String = ""
        Dim sOperation As String = ""
        Dim sConstruction As String = ""
        Dim strSashMaterial As String = ""
        Dim strFrameThickness As String = ""
        Dim strWindowHardware As String = ""
        Dim strDoorHardware As String = ""
        Dim strFrameType As String = ""
        Dim strHinging As String = ""
        Dim strStopProfile As String = ""

        ' Each unit sets at most one series flag, because the series tests are an ElseIf chain and
        ' the first match wins. A series name containing both "Classic" and "Heritage" sets only
        ' bHasHeritage.
        For Each oAWindow As Window In oSMG.WIDs
            'CHECK FOR FRAME TYPES
            If ((oAWindow.ProductType.ToString.Contains("Door")) And (Not oAWindow.ProductConfiguration.ToString.Contains("Transom"))) Or oAWindow.ProductType.ToString.Contains("Sidelite") Then
                bHasDoor = True
            End If
            If oAWindow.SeriesName.ToString.Contains("Vivante") Then
                bHasVivante = True
            ElseIf oAWindow.SeriesName.ToString.Contains("Heritage") Then
                bHasHeritage = True
            ElseIf oAWindow.SeriesName.ToString.Contains("Classic") Then
                bHasClassic = True
            ElseIf oAWindow.SeriesName.ToString.Contains("Ultra") Then
                bHasUltra = True
            ElseIf oAWindow.SeriesName.ToString.Contains("Latitude") Then
                bHasLatitude = True
            ElseIf oAWindow.SeriesName.ToString.Contains("Windquest") Then
                bHasWindquest = True
            ElseIf oAWindow.SeriesName.ToString.Contains("Advantage") Then
                bHasAdvantage = True
            ElseIf oAWindow.SeriesName.ToString.Contains("Teutonic") Then
                bHasTeutonic = True
            ElseIf oAWindow.SeriesName.ToString.Contains("VistaLuxe") Then
                bHasVistaLuxe = True
            ElseIf oAWindow.SeriesName.ToString.Contains("Forgent") Then
                bHasForgent = True

            End If

        Next

        ' Only Latitude and Windquest make a group "exterior", and many later rules rely on
        ' bHasExterior implying one of those two series.
        If bHasLatitude Or bHasWindquest Then
            bHasExterior = True
        End If

        'Cycle through and get all the answer 
        For i As Integer = 0 To oSMG.WIDs.Count - 1


            strUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Model", True, "")
            sCladProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Clad Profile", True, "")
            sOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Operation", True, "")
            sConstruction = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Construction Type", True, "")
            strSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Sash Material", True, "")
            strFrameThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Frame Thickness", True, "")
            strWindowHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Hardware-Accessories", "Window Hardware", True, "")
            strDoorHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Hardware-Accessories", "Door Hardware", True, "")
            strFrameType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Frame Type", True, "")
            strHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Hinging", True, "")
            strStopProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Stop Profile", True, "")

            ' The model tests mix substring and exact checks. "XL Sterling", "Magnum" and
            ' "Majesta" only need to appear in the model, but "Old World Classic" must match the
            ' model exactly.
            If strUnit.Contains("XL Sterling") Then bHasXLVLSterling = True

            If strUnit.Contains("Magnum") Then bHasOversizedXLVLSterling = True
            If sCladProfile = "Yes" Then bHasExteriorNewWorld = True
            If strUnit = "Old World Classic" Then bHasOldWorld = True
            If strUnit.Contains("Majesta") Then bHasMajesta = True
            If sOperation = "Inswing" Then bHasInswing = True
            If sOperation = "Outswing" Then bHasOutswing = True
            If strSashMaterial = "Fiberglass" Then bHasFiberglass = True
            If strSashMaterial.Contains("Steel") Then bHasSteel = True
            ' The doubled quote is VB's escape, so these compare against the text 2 1/4" or 2 1/8"
            ' with a trailing inch mark.
            If strFrameThickness = "2 1/4""" Or strFrameThickness = "2 1/8""" Then bHasThickFrame = True


            'CHECK FOR FRAME TYPES
            If CSSharedFunctions.CC_IsInswingCasement(oSMG.WIDs(i)) Then bHasInswingCasement = True


            '*************************************************************************************
            'CHECK FOR FRAME TYPES
            If CSSharedFunctions.CC_IsInswingFrenchCasement(oSMG.WIDs(i)) Then bHasInswingFrenchCasement = True

            If CSSharedFunctions.CC_IsCasement(oSMG.WIDs(i)) Then bHasCasement = True



            ' The electronic operator flag is only ever set inside this awning branch, but it is
            ' group-wide. An earlier awning with an operator therefore lets a later awning with a
            ' shape bottom mull set bHasBasementUnit.
            If CSSharedFunctions.CC_IsAwning(oSMG.WIDs(i)) Then
                bHasAwning = True
                'NOTE 5/26/2015: EDITED LOGIC TO CHECK ONLY SHAPE TO THE LEFT AND RIGHT OF A A BOTTOM MULL TO BE BASEBOARD
                If strWindowHardware.Contains("Electronic Operator") Then bHasEXTS = True
                ' The nested checks keep each member access from running on Nothing: the mull list
                ' must be non-empty, BottomMull must exist, and its CurrentAnswer must exist
                ' before the flag is set.
                If oSMG.WIDs(i).BottomMulls.Count > 0 Then
                    If Not oSMG.WIDs(i).BottomMull Is Nothing Then
                        If oSMG.WIDs(i).BottomMull.MullType = MullTypes.Shape Then
                            If Not oSMG.WIDs(i).BottomMull.CurrentAnswer Is Nothing Then
                                If bHasEXTS Then bHasBasementUnit = True
                            End If
                        End If
                    End If
                End If
            End If
            ' bHasVistaLuxe is already final from the first loop, so any casement or awning whose
            ' Hinging is not "S" marks the whole VistaLuxe group.
            If (CSSharedFunctions.CC_IsAwning(oSMG.WIDs(i)) Or CSSharedFunctions.CC_IsCasement(oSMG.WIDs(i))) And Not CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Hinging", True, "") = "S" Then
                If bHasVistaLuxe Then bHasVLCasementAwning = True
            End If
            If CSSharedFunctions.CC_IsCasementAwningPicture(oSMG.WIDs(i)) Then bHasCasementCAP = True
            If CSSharedFunctions.CC_IsCasementAwningTransom(oSMG.WIDs(i)) Then bHasCasementTransoms = True
            If CSSharedFunctions.CC_IsFrenchCasement(oSMG.WIDs(i)) Then bHasFrenchCasement = True
            If CSSharedFunctions.CC_IsTiltTurn(oSMG.WIDs(i)) Then bHasTiltTurn = True

            If CSSharedFunctions.CC_IsCasementBay(oSMG.WIDs(i)) Then bHasCasementBay = True
            If CSSharedFunctions.CC_IsCasementBow(oSMG.WIDs(i)) Then bHasCasementBow = True

            If CSSharedFunctions.CC_IsDoubleHung(oSMG.WIDs(i)) Then bHasDoubleHung = True
            If CSSharedFunctions.CC_IsDoubleHungStudio(oSMG.WIDs(i)) Then bHasDoubleHungStudio = True
            If CSSharedFunctions.CC_IsDoubleHungTransom(oSMG.WIDs(i)) Then bHasDoubleHungTransom = True
            If CSSharedFunctions.CC_IsDoubleHungBay(oSMG.WIDs(i)) Then bHasDoubleHungBay = True
            If CSSharedFunctions.CC_IsPocketWindow(oSMG.WIDs(i)) Then bHasPocketWindow = True

            If CSSharedFunctions.CC_IsDoubleSlider(oSMG.WIDs(i)) Then bHasDoubleSlider = True
            If CSSharedFunctions.CC_IsTripleSlider(oSMG.WIDs(i)) Then bHasTripleSlider = True

            If CSSharedFunctions.CC_IsSingleHung(oSMG.WIDs(i)) Then bHasSingleHung = True
            If CSSharedFunctions.CC_IsSingleHungStudio(oSMG.WIDs(i)) Then bHasSingleHungStudio = True
            If CSSharedFunctions.CC_IsSingleHungTransom(oSMG.WIDs(i)) Then bHasSingleHungTransom = True
            If CSSharedFunctions.CC_IsSingleHungBay(oSMG.WIDs(i)) Then bHasSingleHungBay = True

            If CSSharedFunctions.CC_IsSingleSlider(oSMG.WIDs(i)) Then bHasSingleSlider = True
            If CSSharedFunctions.CC_IsPictureSlider(oSMG.WIDs(i)) Then bHasPictureSlider = True

            If CSSharedFunctions.CC_IsExteriorDoor(oSMG.WIDs(i)) Then bHasExtDoor = True
            ' The sash-set check combines group flags from the first loop with this unit's frame
            ' thickness, model and frame type, so all four must hold on the same transom unit.
            If CSSharedFunctions.CC_IsSwingingDoorTransom(oSMG.WIDs(i)) Then
                bHasSwingingDoorTransom = True
                'PK-6045
                If (bHasUltra Or bHasHeritage) And strFrameThickness = "2 1/4""" And strUnit = "Match Outswing Door Profile" And strFrameType = "Sash Set" Then bSwingingTransomSashSet = True
            End If

            If CSSharedFunctions.CC_IsSlidingDoor(oSMG.WIDs(i)) Then bHasSlidingDoor = True
            ' Sliding transoms accept two more series than swinging ones, Classic and VistaLuxe,
            ' but keep the same 2 1/4" sash-set rule.
            If CSSharedFunctions.CC_IsSlidingDoorTransom(oSMG.WIDs(i)) Then
                bHasSlidingTransom = True
                ' PK-6045
                If (bHasUltra Or bHasHeritage Or bHasClassic Or bHasVistaLuxe) And strFrameThickness = "2 1/4""" And strUnit = "Match Sliding Door Profile" And strFrameType = "Sash Set" Then bSlidingTransomSashSet = True
            End If
            If CSSharedFunctions.CC_IsFoldingDoorOrWindow(oSMG.WIDs(i)) Then bHasFoldingDoor = True
            If CSSharedFunctions.CC_IsVistaLuxeDirectSet(oSMG.WIDs(i)) Then bVistaLuxeDirectSet = True
            If CSSharedFunctions.CC_IsBasement(oSMG.WIDs(i)) Then bHasBasement = True
            If CSSharedFunctions.CC_IsLinealExtensionJambs(oSMG.WIDs(i)) Then bHasLinealExtensionJambs = True
            ' And binds tighter than Or here, so this reads VistaLuxe And ((swinging transom And
            ' Sash Set) Or exterior door). The transom flag may come from an earlier unit, while
            ' strFrameType is this unit's.
            If bHasVistaLuxe And (bHasSwingingDoorTransom And strFrameType = "Sash Set" Or bHasExtDoor) Then bHasDoor = True
            If CSSharedFunctions.CC_IsFSCExteriorDoor(oSMG.WIDs(i)) Then bFSCExteriorDoor = True
            If CSSharedFunctions.CC_IsFSCSlidingDoor(oSMG.WIDs(i)) Then bFSCSlidingDoor = True
            If CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oSMG.WIDs(i)) Then bFSCSlidingDoorTransom = True
            If CSSharedFunctions.CC_IsForgent1_0(oSMG.WIDs(i)) Then bForgent1_0 = True
            If CSSharedFunctions.CC_IsForgent2_0(oSMG.WIDs(i)) Then bForgent2_0 = True
            If CSSharedFunctions.CC_IsSingleSliding(oSMG.WIDs(i)) Then bSingleSliding = True
            If CSSharedFunctions.CC_IsDoubleSliding(oSMG.WIDs(i)) Then bDoubleSliding = True
            If CSSharedFunctions.CC_IsTripleSliding(oSMG.WIDs(i)) Then bTripleSliding = True
            If CSSharedFunctions.CC_IsQuadSliding(oSMG.WIDs(i)) Then bQuadSliding = True
            If CSSharedFunctions.CC_IsUserOnDevServer(oSMG.WIDs(i)) Then bUserOnDevServer = True
            If CSSharedFunctions.CC_IsVistaLuxeComplementaryWithMatchedNailFin(oSMG.WIDs(i)) Then bVLSeriesAndVNComplementary = True
            If CSSharedFunctions.CC_IsComplementaryProducts(oSMG.WIDs(i)) Then bVSeriesAndVNComplementary = True
            ' The floor-sill complementary flag is only checked for units that have a floor sill,
            ' and it can later also turn on bVSeriesAndVNComplementary.
            If CSSharedFunctions.CC_IsWindowWithFloorSill(oSMG.WIDs(i)) Then
                If CSSharedFunctions.CC_IsVistaLuxeFloorSillToMatchComplementary(oSMG.WIDs(i)) Then bVSeriesAndVNComplementaryWInswingDoorSurrounded = True
            End If
            If CSSharedFunctions.CC_IsForgent(oSMG.WIDs(i)) Then
                If strUnit = "Glastra" Then bForgentGlastra = True
            End If
            ' Both bForgentGlastra and the casement or awning flags accumulate across units. Once
            ' a Glastra unit has been seen, a casement seen earlier or later is enough to set the
            ' direct-set flag.
            If bForgentGlastra Then
                If bHasCasement Or bHasAwning Or bHasCasementCAP Or CSSharedFunctions.CC_IsForgentCasementAwningDirectSet(oSMG.WIDs(i)) Then bForgentCasementAwningDirectSet = True
            End If
            If CSSharedFunctions.CC_IsPivotDoor(oSMG.WIDs(i)) Then bPVTLP = True
            If CSSharedFunctions.CC_IsVistaLuxeAL(oSMG.WIDs(i)) Then bVistaLuxeAL = True
        Next

        'SET GROUP ID 
        If strFloorSill.StartsWith("Match") Then
            bHasDoor = True
            If bVSeriesAndVNComplementaryWInswingDoorSurrounded Then bVSeriesAndVNComplementary = True
        End If

        If strFloorSill.Contains("Inswing") Then bHasInswing = True
        If strFloorSill.Contains("Outswing") Then bHasOutswing = True
        ' These substring tests let the floor sill answer supply inswing, outswing and thick-frame
        ' facts that no unit answered.
        If strFloorSill.Contains("2 1/4""") Or strFloorSill.Contains("2 1/8""") Then bHasThickFrame = True
        ' Precedence makes the "Push Out" or "Crank Out" model test apply only to the two transom
        ' flags. Any casement, awning, CAP, casement transom or French casement sets the flag on
        ' its own. The model tested is the last unit's.
        If bHasCasement Or bHasAwning Or bHasCasementCAP Or bHasCasementTransoms Or bHasFrenchCasement Or (bHasSlidingTransom Or bHasSwingingDoorTransom) And (strUnit.Contains("Push Out") Or strUnit.Contains("Crank Out")) Then bHasCasementOutswings = True
        ' Any casement outswing also counts as a bay here, so bHasBay is broader than bay and bow
        ' units.
        If bHasCasementOutswings Or (bHasCasementBay Or bHasCasementBow) Then bHasBay = True
        If bHasCasementBay Or bHasCasementBow Or bHasDoubleHungBay Or bHasSingleHungBay Then bIsPicture = True

        Dim bIsReplacement As Boolean = False
        ' Replacement only applies to Windquest or Latitude groups. It needs either a replacement
        ' prep containing "Remove Fin", or a "Replacement : 3 1/4" model together with a double
        ' hung or slider unit.
        If (bHasWindquest Or bHasLatitude) AndAlso (strReplacementPrep.Contains("Remove Fin") Or strUnit.Contains("Replacement : 3 1/4") And (bHasDoubleHung Or bHasDoubleSlider Or bHasTripleSlider)) Then bIsReplacement = True
        ' The result is used only in the VistaLuxe inswing branch below, where it selects VL4 or
        ' VL4-214.
        Dim bHasNonInswingsInVNComplementary As Boolean = IsVistaLuxeInswingDoorSurroundedByNonInswings(oSMG)

        ' This branch is for groups with no door and no tilt-and-turn, unless they hold a swinging
        ' transom matching an inswing door profile. The order is significant because the first
        ' true test wins. For example, a Vivante group that also has a basement unit gets JB32,
        ' not JB25.
        If Not bHasDoor And Not bHasTiltTurn And Not (bHasSwingingDoorTransom And strUnit = "Match Inswing Door Profile") Then
            If bHasVivante Then
                TrimGroupID = "JB32"
            ElseIf bHasBasement And Not bIsReplacement Then
                TrimGroupID = "JB25"
            ElseIf bHasBasement Then
                TrimGroupID = "JB26"
            ElseIf bSwingingTransomSashSet Then
                TrimGroupID = "JB1-214"
            ElseIf bSlidingTransomSashSet And bHasVistaLuxe And bVLSeriesAndVNComplementary Then
                TrimGroupID = "JB1-214GP-VLC"
            ElseIf bSlidingTransomSashSet And (bHasUltra Or bHasClassic Or bHasExteriorNewWorld Or bHasVistaLuxe) Then
                TrimGroupID = "JB1-214GP"
            ElseIf bSlidingTransomSashSet And bHasHeritage Then
                TrimGroupID = "JB8-214GP"
            ElseIf bHasEXTS And bHasHeritage Then
                TrimGroupID = "AWN-EO-W"
            ElseIf bHasEXTS And bHasUltra And Not (strUnit.Contains("EP") Or strUnit.Contains("XL")) Then
                TrimGroupID = "AWN-EO-U"
            ElseIf bHasEXTS And bHasUltra And (strUnit.Contains("EP") Or strUnit.Contains("XL")) Then
                TrimGroupID = "AWN-EO-UEP"
            ElseIf Not bHasExterior And Not bHasOversizedXLVLSterling And Not bHasCasementOutswings And Not bHasBay And Not bHasOldWorld And Not bHasMajesta And Not bHasInswingCasement And Not bHasInswingFrenchCasement And Not bHasVistaLuxe And Not bHasXLVLSterling And Not bHasPocketWindow Then
                TrimGroupID = "JB1"
            ElseIf bHasMajesta Then
                TrimGroupID = "JB-MJ"
            ElseIf bHasXLVLSterling Then
                TrimGroupID = "JB-XL"
            ElseIf bHasOldWorld Then
                TrimGroupID = "JB-OW"
            ElseIf bHasPocketWindow Then
                TrimGroupID = "3-1/4"
            ElseIf bHasHeritage And Not bHasExteriorNewWorld And bHasBay Then
                TrimGroupID = "JB11"
            ElseIf bHasUltra And bHasBay And Not (strUnit.Contains("EP Crank Out") Or strUnit.Contains("XL Crank Out") Or strUnit.Contains("EP Push Out")) Then
                TrimGroupID = "JB13"
            ElseIf bHasUltra And bHasBay And (strUnit.Contains("EP Crank Out") Or strUnit.Contains("XL Crank Out") Or strUnit.Contains("EP Push Out")) Then
                TrimGroupID = "JB-EP706"
            ElseIf (bHasClassic Or bHasExteriorNewWorld) And bHasBay Then
                TrimGroupID = "JB12"
            ElseIf bHasWindquest And Not bIsReplacement Then
                TrimGroupID = "JB23"
            ElseIf bHasWindquest And bIsReplacement And strExteriorCasing_Accessories = """J"" Channel" Then
                TrimGroupID = "JB19"
            ElseIf bHasWindquest And bIsReplacement And strExteriorCasing_Accessories = "Stucco Fin" Then
                TrimGroupID = "JB17"
            ElseIf bHasWindquest And bIsReplacement Then
                TrimGroupID = "JB14"
            ElseIf bHasLatitude And Not bIsReplacement And (bHasSingleHung Or bHasSingleHungStudio Or bHasSingleHungTransom Or bHasSingleSlider Or bHasPictureSlider) Then
                TrimGroupID = "JB2"
            ElseIf bHasExterior And bIsReplacement And (bHasSingleHung Or bHasSingleHungStudio Or bHasSingleHungTransom Or bHasSingleSlider Or bHasPictureSlider) Then
                TrimGroupID = "JB21"
            ElseIf bHasExterior And Not bIsReplacement And (bHasCasementOutswings Or strUnit.Contains("Replacement : 3 1/4") And (bHasDoubleHungStudio Or bHasDoubleHungTransom)) Then
                TrimGroupID = "JB4"
            ElseIf bHasExterior And (bIsReplacement And Not bHasDoubleHung And Not bHasDoubleHungStudio And Not bHasDoubleHungTransom And Not bHasDoubleSlider And Not bHasTripleSlider) Or bIsReplacement And strUnit.Contains("Replacement : 3 1/4") Then
                TrimGroupID = "JB14"
            ElseIf bHasLatitude And Not bIsReplacement And (bHasDoubleHung Or bHasDoubleHungStudio Or bHasDoubleHungTransom Or bHasDoubleSlider Or bHasTripleSlider) Then
                TrimGroupID = "JB3"
            ElseIf bHasExterior And bIsPicture Then
                TrimGroupID = "VBW"
            ElseIf bHasOversizedXLVLSterling Then
                TrimGroupID = "JB10"
            ElseIf bHasExterior And (Not bIsReplacement And bHasSlidingTransom) Or bIsReplacement And (bHasDoubleHung Or bHasDoubleHungStudio Or bHasDoubleHungTransom Or bHasDoubleSlider Or bHasTripleSlider) Then
                TrimGroupID = "JB9"
            ElseIf bHasExterior And bHasSlidingTransom Then
                TrimGroupID = "JB16"
            ElseIf bHasExterior And bHasSwingingDoorTransom And Not bIsReplacement Then
                TrimGroupID = "JB6"
            ElseIf bHasExterior And bHasSwingingDoorTransom Then
                TrimGroupID = "JB15"
            ElseIf bHasInswingCasement Or bHasInswingFrenchCasement Then
                TrimGroupID = "JB7"
            ElseIf bHasLinealExtensionJambs And bHasExterior Then
                TrimGroupID = "COMP1"
            Else
                TrimGroupID = "??"
            End If

            ' SUBPRODUCT: TILT & TURN
        ElseIf bHasTiltTurn Then
            If sConstruction = "Basic Frame" Then
                TrimGroupID = "2-7/16"
            ElseIf sConstruction = "Finished Frame" Or sConstruction = "Flush Unit" Then
                TrimGroupID = "TT"
            Else
                TrimGroupID = "??"
            End If


            'ALL OTHER SCENARIOS (NOT UNDER SUBPRODUCTS)
        ElseIf bHasVivante Then
            TrimGroupID = "JB32"
        ElseIf bHasFoldingDoor Then
            TrimGroupID = "JB-FD"
        ElseIf bPVTLP And Not bVistaLuxeAL Then
            TrimGroupID = "JB1"
            ' Pivot door groups start at JB1 and switch to JB1-PVTLP only when the last unit's
            ' door hardware is exactly "Full Length Lock Pull".
            If strDoorHardware = "Full Length Lock Pull" Then TrimGroupID = "JB1-PVTLP"                           'PK-9036

        ElseIf Not bHasFiberglass And Not bHasSteel And (bHasOutswing Or bHasInswing And bHasHeritage) Then
            ' This is (not thick) Or (VistaLuxe And not complementary). A VistaLuxe group with a 2
            ' 1/4" frame and no complementary products therefore still gets JB1.
            If Not bHasThickFrame Or bHasVistaLuxe And Not bVSeriesAndVNComplementary Then
                TrimGroupID = "JB1"
            Else
                TrimGroupID = "JB1-214"
            End If
        ElseIf bHasFiberglass And (bHasOutswing Or bHasInswing And bHasHeritage) Then
            TrimGroupID = "FG"
        ElseIf bHasSteel Then
            TrimGroupID = "ST"
        ElseIf bHasUltra And bHasInswing Or bHasVistaLuxe And (bHasInswing Or bHasSwingingDoorTransom And strFrameType = "Sash Set") Then
            If bHasUltra Then
                If Not bHasThickFrame Then
                    TrimGroupID = "JB5"
                Else
                    TrimGroupID = "JB5-214"
                End If
            ElseIf bHasVistaLuxe Then
                ' The VistaLuxe codes are tried in a fixed order: matched nail fin or floor-sill
                ' complementary, then other complementary, then non-inswing surround, then the
                ' plain code. Each has a thick-frame variant with "-214".
                If bVLSeriesAndVNComplementary Or bVSeriesAndVNComplementaryWInswingDoorSurrounded Then
                    If Not bHasThickFrame Then
                        TrimGroupID = "VL10"
                    Else
                        TrimGroupID = "VL10-214"
                    End If
                ElseIf bVSeriesAndVNComplementary Then
                    If Not bHasThickFrame Then
                        TrimGroupID = "VL11"
                    Else
                        TrimGroupID = "VL11-214"
                    End If
                ElseIf bHasNonInswingsInVNComplementary Then
                    If Not bHasThickFrame Then
                        TrimGroupID = "VL4"
                    Else
                        TrimGroupID = "VL4-214"
                    End If
                Else
                    If Not bHasThickFrame Then
                        TrimGroupID = "VL1"
                    Else
                        TrimGroupID = "VL1-214"
                    End If
                End If
            End If
        ElseIf bHasClassic And bHasInswing Then
            TrimGroupID = "JB7"
        ElseIf bHasExterior And bHasExtDoor And Not bIsReplacement Then
            TrimGroupID = "JB6"
        ElseIf bHasExterior And bHasExtDoor Then
            TrimGroupID = "JB15"
        ElseIf bHasSlidingDoor And bHasVistaLuxe And bVLSeriesAndVNComplementary Then
            If Not bHasThickFrame Then
                TrimGroupID = "JB1-VLC"
            Else
                TrimGroupID = "JB1-214GP-VLC"
            End If
        ElseIf bHasSlidingDoor And (bHasUltra Or bHasClassic Or bHasExteriorNewWorld Or bHasVistaLuxe) Then
            If Not bHasThickFrame Then
                TrimGroupID = "JB1"
            Else
                TrimGroupID = "JB1-214GP"
            End If
        ElseIf bHasSlidingDoor And bHasHeritage Then
            If Not bHasThickFrame Then
                TrimGroupID = "JB8"
            Else
                TrimGroupID = "JB8-214GP"
            End If
        ElseIf bHasLatitude And bHasSlidingDoor And Not bIsReplacement Then
            TrimGroupID = "JB24"
        ElseIf bHasLatitude And bHasSlidingDoor Then
            TrimGroupID = "JB16"
        ElseIf bHasWindquest And bHasSlidingDoor And bIsReplacement And strExteriorCasing_Accessories = """J"" Channel" Then
            TrimGroupID = "JB30"
        ElseIf bHasWindquest And bHasSlidingDoor And bIsReplacement And strExteriorCasing_Accessories = "Stucco Fin" Then
            TrimGroupID = "JB31"
        ElseIf bHasWindquest And bHasSlidingDoor And bIsReplacement Then
            TrimGroupID = "JB18"
        ElseIf bHasWindquest And bHasSlidingDoor Then
            TrimGroupID = "JB9"
        ElseIf bHasForgent Then
            TrimGroupID = "FRGT1"
        ElseIf bHasAdvantage Then
            TrimGroupID = "JB20"
        Else
            TrimGroupID = "??"
        End If

        '************************************************************
        'OTHER TRIMS THAT DON'T FOLLOW A FRAME TYPE
        If strExteriorCasing_Accessories = "Stucco Casing (B8329)" Then TrimGroupID = TrimGroupID & "-S"
        '************************************************************

        '*************
        'STARTS PK-9102
        '*************
        If bHasTeutonic Then
            If strUnit.Contains("European") Then
                TrimGroupID = "JB27-NEW"
            ElseIf strUnit.Contains("North American No Fin") Then
                TrimGroupID = "JB28-NEW"
            ElseIf strUnit.Contains("North American with Fin") Then
                TrimGroupID = "JB29-NEW"
            ElseIf bHasSlidingDoor Or bHasSlidingTransom Then
                If Not (bFSCSlidingDoor Or bFSCSlidingDoorTransom) Then
                    ' And binds tighter than Or, so this is "No" Or ("Yes" And drill only). The
                    ' FSC branch below uses Contains("No") rather than an exact match.
                    If strPrepForInstallation = "No" Or strPrepForInstallation = "Yes" And strInstallationPrep = "Drill for Installation Only" Then
                        TrimGroupID = "FRGT2-NEW"
                    Else
                        TrimGroupID = "FRGT1-NEW"
                    End If
                Else
                    If strPrepForInstallation.Contains("No") Or strPrepForInstallation = "Yes" And strInstallationPrep = "Drill for Installation Only" Then
                        TrimGroupID = "FRGT2"
                    Else
                        TrimGroupID = "FRGT1"
                    End If
                End If
            End If
        End If
        '*************
        'END PK-9102
        '*************



        '*************
        'STARTS PK-19642
        '*************
        If bHasForgent Then
            Dim bForgentAndGlastra_Member_Start As Boolean = False
            ' The Glastra path needs a Glastra model and at least one Forgent variant or
            ' direct-set flag. This guarantees one of the inner variant tests can match.
            If (bForgent1_0 Or bForgent2_0 Or bForgentCasementAwningDirectSet) And bForgentGlastra Then
                bForgentAndGlastra_Member_Start = True
            End If
            If bForgentAndGlastra_Member_Start And strCasingStops = "None" Then
                If strGrooveFiller <> "None" Then
                    ' With both 1.0 and 2.0 units present, the ElseIf lets the 1.0 or direct-set
                    ' codes win here. In the no-groove-filler branch below, the two separate Ifs
                    ' let the 2.0 code win instead.
                    If bForgentCasementAwningDirectSet Or bForgent1_0 Then
                        If strInstallationPrep.Contains("Remove Fin") Then
                            If strGrooveFiller = "Flush" Then
                                TrimGroupID = "3-11/16"
                            Else
                                TrimGroupID = "3-1/4"
                            End If
                        Else
                            TrimGroupID = "2-1/2"
                        End If
                    ElseIf bForgent2_0 Then
                        If strInstallationPrep.Contains("Remove Fin") Then
                            TrimGroupID = "4-13/16"
                        Else
                            TrimGroupID = "3-3/4"
                        End If
                    End If
                Else
                    If bForgentCasementAwningDirectSet Or bForgent1_0 Then
                        If strInstallationPrep.Contains("Remove Fin") Then
                            TrimGroupID = "FRG6"
                        Else
                            TrimGroupID = "FRG5"
                        End If
                    End If
                    If bForgent2_0 Then
                        If strInstallationPrep.Contains("Remove Fin") Then
                            TrimGroupID = "FRG3"
                        Else
                            TrimGroupID = "FRG2.0R"
                        End If
                    End If
                End If
            Else
                'PK-21889
                If strInstallationPrep.Contains("Remove Fin") And strCasingStops.Contains("Yes") Then
                    TrimGroupID = "4-1/8"
                ElseIf strInstallationPrep.Contains("Remove Fin") And strCasingStops = "None" Then
                    TrimGroupID = "3-5/8"
                ElseIf strCasingStops = "None" Then
                    TrimGroupID = "FRG"
                ElseIf strCasingStops.Contains("Yes") Then
                    TrimGroupID = "3"
                End If

                ' Forgent 2.0 results replace the codes just set. The second test here uses
                ' Contains("None") where the one above uses an exact match.
                If bForgent2_0 Then
                    If bForgent2_0 And strInstallationPrep.Contains("Remove Fin") And strCasingStops.Contains("Yes") Then
                        TrimGroupID = "5-11/16"
                    ElseIf bForgent2_0 And strInstallationPrep.Contains("Remove Fin") And strCasingStops.Contains("None") Then
                        TrimGroupID = "FRG3"
                    ElseIf bForgent2_0 And strCasingStops = "None" Then
                        TrimGroupID = "FRG2.0"
                    ElseIf bForgent2_0 And strCasingStops.Contains("Yes") Then
                        TrimGroupID = "4-9/16"
                    End If
                End If
            End If
        End If
        '*************
        'END PK-19642
        '*************

        If bFSCExteriorDoor And sOperation = "Inswing" Then TrimGroupID = "FSC"


        ' Every path in this block assigns a code. A VistaLuxe group without doors therefore loses
        ' any earlier result, including the stucco suffix and the Teutonic or Forgent codes.
        If bHasVistaLuxe And Not bHasDoor Then
            If bHasBasementUnit Then
                TrimGroupID = "VL6"
            ElseIf bHasEXTS Or strStopProfile.Contains("Marvel") Then
                TrimGroupID = "VL8"
            ElseIf bHasVLCasementAwning Then
                TrimGroupID = "VL5"
            ElseIf (bHasSlidingTransom Or bSingleSliding Or bDoubleSliding Or bTripleSliding Or bQuadSliding) And bVLSeriesAndVNComplementary Then
                TrimGroupID = "JB1-VLC"
            ElseIf bHasSlidingTransom Or bSingleSliding Or bDoubleSliding Or bTripleSliding Or bQuadSliding Then
                TrimGroupID = "JB1"
            Else
                TrimGroupID = "VL2"
            End If
        End If


        ' The dictionary is only used to check whether a mull is a key, which limits the 3-1/2
        ' stiffener rule to those mulls.
        Dim dicVLSteelKneeWallSM As Dictionary(Of Mull, CSSharedFunctions.MilenixSteelKneeWallMullInfo) = CSSharedFunctions.GetSteelKneeWallMullInfo(oSMG)

        ' Mulls are checked in order and each match can rewrite the code. A 4-1/2 stiffener sets
        ' VL6, and a later 3-1/2 stiffener cannot undo it, because VL6 is not one of the codes it
        ' maps.
        For Each oMull As Mull In oSMG.Mulls
            If Not oMull.SelectedMullOption Is Nothing Then                                      'Nested IF to avoid blowups
                If Not oMull.CurrentAnswer Is Nothing Then
                    'PK-21988
                    If oMull.SelectedMullOption.BackendName = "Steel Stiffener" AndAlso oMull.CurrentAnswer.DisplayName.Contains("4-1/2") Then
                        If bHasVistaLuxe And Not bHasInswing And Not bHasSlidingDoor Then
                            TrimGroupID = "VL6"
                        End If

                    ElseIf oMull.SelectedMullOption.BackendName = "Steel Stiffener" AndAlso oMull.CurrentAnswer.DisplayName.Contains("3-1/2") Then                       'PK-14436  &PK-18453
                        If bHasVistaLuxe And Not bVSeriesAndVNComplementary And dicVLSteelKneeWallSM.ContainsKey(oMull) Then
                            ' Only VL2, VL5 and VL9 are remapped. For example, a non-door
                            ' VistaLuxe casement group coded VL5 becomes VL9, while VL6 or JB1
                            ' stays as it is.
                            If TrimGroupID = "VL2" Or TrimGroupID = "VL5" Or TrimGroupID = "VL9" Then TrimGroupID = "VL9"
                        End If
                    End If
                End If
            End If
        Next


        ' The result is the last assignment made by the base chain or the overrides, and it is
        ' never the empty starting value.
        Return TrimGroupID

    End Function

#End Region

#End Region

End Class
