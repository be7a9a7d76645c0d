' Builds the bill-of-materials sill parts for one horizontal frame segment of a unit and adds each
' part to the given multilevel assembly, through CreatePartByLookup or the shared geometry-based
' part helpers. It first gathers species, finish, sill, operation, frame-thickness and jamb-depth
' answers. A floor-sill window can override several of these, and the sill build-up is then sorted
' into one of three wall-depth classes. The sill answer picks one branch (aluminum inswing,
' aluminum outswing, or the two ADA-compliant sills), and each branch emits its own set of parts.
' Most parts span several units aligned at the sill, so GetAlignedAtSillPartInfo is called once
' per part description, and only the first unit in the returned list creates the part, cut to that
' list's outer extent. One instruction list serves every part, and each part's instructions are
' added just before its creation call.
Imports WeltaRia.FrameworkPK1
Imports System.Math
Imports System.String
Imports ZALDETIA.Tools
Imports WeltaRia
Imports WeltaRia.Common
Imports WeltaRia.PKLibrary.SharedLibrary
Imports TormeVex
Imports CompSettings = WeltaRia.VSACommon.BillOfMaterials.CompSettings


Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

#Region "Subroutines"

#Region "BLM - Sill Parts - VistaLuxe"

    ''' <summary>
    ''' Entry point for the sill parts of one segment. It returns at once for any segment whose
    ''' orientation is not horizontal, so vertical and other segments never reach the part logic
    ''' below. oSegs and oSeg are passed through only to the geometry-based part creation calls.
    ''' oWindow decides both which answers are read and whether this unit is the one that creates a
    ''' shared, multi-unit sill part.
    ''' </summary>
    Private Sub CreateBOMParts_VistaLuxe_Sill(oWindow As WeltaRia.AWindow, oAssembly As TormeVex.MultilevelBom, oSegs() As CompSegment, oSeg As CompSegment)

        'Sill parts are only created for horizontal segments
        If oSeg.Orientation <> Orientation.Horizontal Then Exit Sub

        'declare local variables
        Dim bIsVistaLuxe2_0InswingSill As Boolean, bIsVistaLuxe2_0OutswingSill As Boolean, bIsExteriorDoor As Boolean, bIsComplementaryProducts As Boolean
        ' The "2.0" flags, the exterior-door, complementary, floor-sill and all-stat flags all
        ' come from CSSharedFunctions checks on this window. A later floor-sill answer can still
        ' change bIsComplementaryProducts, so read that flag only after the floor-sill block.
        Dim bIsWindowWithFloorSill As Boolean, bIsAllStat As Boolean

        ' This one instruction list collects the instructions for every part created in this
        ' method. Each part adds its own entries right before its CreatePartByLookup or
        ' CreatePartGeoBOM_CreatePart call, and this method never clears the list itself.
        Dim oInstructionsTable As New TormeVex.MultilevelBomInstructionList
        ' The product sequence code is passed unchanged to every CreatePartByLookup call below.
        Dim sProductSequenceCode As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)
        Dim sFrameSpecies As String = GetInstructionValues(oAssembly.Instructions("Frame Species"))
        Dim sInteriorSpecies As String = GetInstructionValues(oAssembly.Instructions("Interior Species"))
        Dim sExteriorSpecies As String = GetInstructionValues(oAssembly.Instructions("Exterior Species"))
        Dim sExteriorColor As String = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
        Dim sFinishType As String = GetInstructionValues(oAssembly.Instructions("Finish Type"))
        ' Interior species/finish/color information for the frame. Only its ColorFinish text is
        ' used, as sFinishColor_Int, which becomes the Color instruction on the wood threshold,
        ' sill filler and extension jamb parts.
        Dim kSSFC_Int As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
        Dim sFinishColor_Int As String = kSSFC_Int.ColorFinish
        ' Derives the interior species name used for wood parts. Any name containing "Fir" or
        ' "Pine", or exactly "Oak", becomes "Oak", and every other species passes through. For
        ' example, "Douglas Fir" gives "Oak", while "White Oak" stays "White Oak" because the Oak
        ' test is an exact match and Contains is case-sensitive.
        Dim sFrameSpeciesinInches As String = sInteriorSpecies
        If sInteriorSpecies.Contains("Fir") Or sInteriorSpecies.Contains("Pine") Or sInteriorSpecies = "Oak" Then
            sFrameSpeciesinInches = "Oak"
        Else
            sFrameSpeciesinInches = sInteriorSpecies
        End If
        ' sFrameSpeciesFRMT is the species written on threshold, threshold cap, sill filler and
        ' interior nosing parts. It starts from the mapped interior species and is forced to
        ' "White Oak" when the white oak threshold option is selected for this window.
        Dim sFrameSpeciesFRMT As String = sFrameSpeciesinInches
        Dim bIsWhiteOakThresholdSelected As Boolean = CSSharedFunctions.CC_WhiteOakThreshold(oWindow)
        If bIsWhiteOakThresholdSelected = True Then
            sFrameSpeciesFRMT = "White Oak"
        End If
        ' The same Fir/Pine/Oak mapping is applied to the exterior species. The result is used
        ' only for the outswing Sill Sub Base and Floor Sill Base Filler parts, which take their
        ' species from the exterior side.
        Dim sFrameSpeciesinInchesForExt As String = sExteriorSpecies
        If sExteriorSpecies.Contains("Fir") Or sExteriorSpecies.Contains("Pine") Or sExteriorSpecies = "Oak" Then
            sFrameSpeciesinInchesForExt = "Oak"
        Else
            sFrameSpeciesinInchesForExt = sExteriorSpecies
        End If

        '2.0 Stuff
        bIsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oWindow)
        ' The complementary, floor-sill and all-stat flags gate part choice throughout. bIsAllStat
        ' is tested together with bIsExteriorDoor to skip or substitute threshold and filler
        ' parts.
        bIsComplementaryProducts = CSSharedFunctions.CC_IsComplementaryProducts(oWindow)
        bIsWindowWithFloorSill = CSSharedFunctions.CC_IsWindowWithFloorSill(oWindow)
        bIsAllStat = CSSharedFunctions.CC_IsAllStat(oWindow)
        ' These unit answers are read as back-end values and compared as exact strings below.
        ' Frame thickness must match "2 1/8""" or "2 1/4""" literally, with the inch mark, for the
        ' thicker-frame part numbers to be chosen.
        Dim sFrameStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Style", True)
        Dim sStopProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Stop Profile", True)
        Dim sHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        Dim sOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)
        Dim sSideliteOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation", True)
        Dim sFrameThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True)
        ' Vintage is read through CommonConstants rather than CSSharedFunctions. It is used only
        ' to exclude one vintage value when the outswing-style floor sill flag is derived.
        Dim sVintage As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)
        Dim sWeatherstripColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Weatherstrip Color", True)
        ' The exterior casing answer and jamb depth come from the parent wrapping rather than the
        ' unit. An exterior casing answer that is neither "No Casing" nor empty marks both ends as
        ' cased in the astragal and expander length rules.
        Dim sExtFAndSC As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        Dim sJambDepth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
        ' dWallThickness keeps the jamb depth exactly as answered. dJambDepth starts equal to it
        ' but may be reduced for a flush interior look. The complementary build-up thresholds test
        ' dWallThickness, while the other build-up thresholds test dJambDepth.
        Dim dWallThickness As Single = CommonConstants.Frac2Num(sJambDepth)
        Dim dJambDepth As Single
        dJambDepth = dWallThickness

        'Determine if window, or unit this segment is for has a ADA-compliant w/ Thermal Break
        Dim sWindowHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True)
        ' bADACompliant is true when either the window hardware or the stop profile answer equals
        ' the operator-related value tested on the next line. It only selects the ADA variant of
        ' the floor sill extension jamb part numbers, in both the inswing and outswing branches.
        Dim bADACompliant As Boolean = False
        If sWindowHardware = "Marvel Electronic Operator" Or sStopProfile = "Square (Match Marvel Operator)" Then bADACompliant = True

        ' The floor sill offset returned by the custom value is negated here. It is used only in
        ' the outswing floor-sill extension jamb, where it shifts the left adjustment: a returned
        ' value of 1 gives -1 here.
        Dim dOffSetFloorSill As Single = -CSSharedFunctions.CustomValue("ReturnFloorSillOffset", oWindow.ParentCommon, oWindow)
        bIsVistaLuxe2_0InswingSill = CSSharedFunctions.CC_IsVistaLuxe2_0InswingSill(oWindow)

        'Get door sill or floor sill material
        Dim sSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
        ' Starts from the door sill material and color. For windows with a floor sill, the block
        ' below replaces them with the floor sill answers, so the sill color/finish derived
        ' afterwards follow whichever sill actually applies.
        Dim sSillColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill Color", True)
        ' For a floor-sill window the floor sill answer drives several earlier values. Any answer
        ' starting with "Match Aluminum" becomes plain "Aluminum" so it reaches the aluminum
        ' branches. An answer containing "Inswing" or "Outswing" overrides the unit operation. One
        ' containing a 1 3/4 or 2 1/4 inch thickness overrides the frame thickness. The floor sill
        ' color replaces the door sill color, and a match-complementary setting can turn the
        ' complementary flag on.
        If bIsWindowWithFloorSill = True Then
            Dim sFloorSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True)
            sSill = sFloorSill
            If sFloorSill.StartsWith("Match Aluminum") Then sSill = "Aluminum"
            If sFloorSill.Contains("Inswing") Then
                sOperation = "Inswing"
            ElseIf sFloorSill.Contains("Outswing") Then
                sOperation = "Outswing"
            End If
            If sFloorSill.Contains("1 3/4""") Then
                sFrameThickness = "1 3/4"""
            ElseIf sFloorSill.Contains("2 1/4""") Then
                sFrameThickness = "2 1/4"""
            End If

            sSillColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Floor Sill Color", True)
            If CSSharedFunctions.CC_IsVistaLuxeFloorSillToMatchComplementary(oWindow) Then bIsComplementaryProducts = True
        End If

        ' Color and finish type are split out of the final sill color answer. They feed the Color
        ' and Finish Type instructions of every aluminum extrusion part, and the color part of
        ' their descriptions.
        Dim sSillColor_Color As String = GetDoorSillColor_Color(sSillColor)
        Dim sSillColor_FinishType As String = GetDoorSillColor_FinishType(sSillColor)

        ' bIsVistaLuxe2_0OutswingSill is true only for a floor-sill window that also has the 2.0
        ' inswing sill and whose vintage is not the one excluded value. It then changes the floor
        ' sill filler length, the filler and extension jamb part numbers, and whether the door
        ' sill filler is made.
        bIsVistaLuxe2_0OutswingSill = False
        If bIsWindowWithFloorSill And bIsVistaLuxe2_0InswingSill AndAlso sVintage <> "#618" Then
            bIsVistaLuxe2_0OutswingSill = True
        End If

        ' An inswing unit whose sidelite operation is "Fixed - Direct Set" is treated as outswing.
        ' This runs after the floor sill override, so it also applies to a floor-sill answer
        ' containing "Inswing", and every later test of sOperation, including the build-up flags
        ' below, sees the final value.
        If sOperation = "Inswing" And sSideliteOperation = "Fixed - Direct Set" Then
            sOperation = "Outswing"
        End If

        ' A flush interior look reduces only dJambDepth, by 5/16 inch. For a non-complementary 1
        ' 3/4 inch frame and a 6 9/16 jamb, the depth becomes 6.25, so the build-up falls from the
        ' mulled one-piece class to the single-L class. Complementary units test dWallThickness,
        ' so this reduction does not affect them.
        If CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Flush Interior Look", True) = "Yes" Then
            dJambDepth = dJambDepth - 0.3125
        End If

        ' The sub-mull group of this window, when there is one, supplies the interior mull casing
        ' info per mull. With no group the dictionary stays empty, so every later ContainsKey test
        ' fails and no "Basic" casing adjustment is made.
        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
        Dim dictMIJCI As New Dictionary(Of WeltaRia.Mull, CommonConstants.MilenixInteriorMullCasingInfo)
        If oSMG IsNot Nothing Then
            dictMIJCI = CSSharedFunctions.GetInteriorMullCasingInfo(oSMG)
        End If

        'the sill build-up depends on the wall depth
        Dim bInswing_NeedDoubleL_Northern As Boolean = False
        ' Exactly one of these three flags is set when the final operation is Inswing, and none is
        ' set otherwise. The outswing and ADA branches still read them, where they stay false
        ' unless the operation is Inswing.
        Dim bInswing_NeedSingleL_Northern As Boolean = False
        Dim bInswing_NeedMulledSill_1Piece_Northern As Boolean = False
        ' The build-up class comes from a depth compared with two limits. Complementary units
        ' compare dWallThickness with 6.3125/7.3125 (2 1/8 or 2 1/4 frame) or 5.8125/6.8125 (other
        ' frames). All others compare dJambDepth with 5.9375/6.9375 or 5.5625/6.5625. Below the
        ' first limit gives double L, below the second gives single L, and otherwise mulled
        ' one-piece. For example, a non-complementary 1 3/4 frame with a 4 9/16 jamb gives double
        ' L.
        If sOperation = "Inswing" Then
            If bIsComplementaryProducts = True Then
                If sFrameThickness = "2 1/8""" Or sFrameThickness = "2 1/4""" Then
                    Select Case dWallThickness
                        Case Is < 6.3125
                            bInswing_NeedDoubleL_Northern = True
                        Case Is < 7.3125
                            bInswing_NeedSingleL_Northern = True
                        Case Else
                            bInswing_NeedMulledSill_1Piece_Northern = True
                    End Select
                Else
                    Select Case dWallThickness
                        Case Is < 5.8125
                            bInswing_NeedDoubleL_Northern = True
                        Case Is < 6.8125
                            bInswing_NeedSingleL_Northern = True
                        Case Else
                            bInswing_NeedMulledSill_1Piece_Northern = True
                    End Select
                End If
            ElseIf sFrameThickness = "2 1/8""" Or sFrameThickness = "2 1/4""" Then
                Select Case dJambDepth
                    Case Is < 5.9375
                        bInswing_NeedDoubleL_Northern = True
                    Case Is < 6.9375
                        bInswing_NeedSingleL_Northern = True
                    Case Else
                        bInswing_NeedMulledSill_1Piece_Northern = True
                End Select
            Else
                Select Case dJambDepth
                    Case Is < 5.5625
                        bInswing_NeedDoubleL_Northern = True
                    Case Is < 6.5625
                        bInswing_NeedSingleL_Northern = True
                    Case Else
                        bInswing_NeedMulledSill_1Piece_Northern = True
                End Select
            End If
        End If

        ' Scratch values reused by every part below. Each part block sets the values it needs
        ' before use, so one part's leftovers (part number, cut length, jamb offsets) must not be
        ' relied on by the next.
        Dim sModels As String = ""
        Dim sPart As String = ""
        Dim sPartDescription As String = ""
        Dim dSillCutLength As Single = 0
        Dim sDescription As String = ""
        Dim oPartSettings As CompSettings = Nothing
        Dim dExtJambExtensionRight As Single = 0
        Dim dExtJambExtensionLeft As Single = 0
        Dim dExtJambWidthLeft As Single = 0
        Dim dExtJambWidthRight As Single = 0
        Dim dLargerExtensionLOS, dLargerExtensionROS As Single
        ' Output holders for GetAlignedAtSillPartInfo. After each call the code reads the aligned
        ' window list and the left/right mulls with their sub-window flags, so these values always
        ' belong to the most recent part description passed.
        Dim bAlignedFrame_WindowList As New WeltaRia.WindowList
        Dim bAlignedFrame_eMullLeft As WeltaRia.Mull = Nothing
        Dim bAlignedFrame_eMullRight As WeltaRia.Mull = Nothing
        Dim bMull1IsSubWindow As Boolean = False
        Dim bMull2IsSubWindow As Boolean = False

        Dim oSubWindows As WindowList
        ' The sub-units of type Window are only counted. An exterior door with exactly two of them
        ' gets the astragal seal base and pile parts in the inswing branch.
        oSubWindows = oWindow.SubUnits.GetByType(WeltaRia.SubUnitTypes.Window)

        ' The segment orientation text, which is always horizontal here because of the early exit,
        ' is passed into every part description built below.
        Dim sOrientationString As String = oSeg.Orientation.ToString()

        Dim bLeftWindowExists As Boolean = False
        Dim bRightWindowExists As Boolean = False

        ' Scans the sub-mull group for real vertical mulls with positive height, and checks every
        ' top and bottom window of each. If a window has no non-None left mull, bLeftWindowExists
        ' becomes true, and the same holds for the right side. Once set, a flag stays true, so a
        ' single qualifying window anywhere in the group sets it. With no group both flags stay
        ' false.
        If oSMG IsNot Nothing Then
            For Each oMull As WeltaRia.Mull In oSMG.Mulls
                'If mull is not blank, then see if any window is next to it
                If oMull.MullType <> MullTypes.None Then
                    Dim oSMGWindowLists As New WindowList
                    If oMull.MullOrientation = MullOrientations.Vertical AndAlso oMull.Height > 0 Then
                        'a window is next to this mull, get all top and bottom mulled windows
                        oSMGWindowLists.AddRange(oMull.TopWindows)
                        oSMGWindowLists.AddRange(oMull.BottomWindows)

                        For Each oAWindow As WeltaRia.AWindow In oSMGWindowLists
                            Dim bFoundMull As Boolean = False
                            For Each eLftMull As WeltaRia.Mull In oAWindow.LeftMulls
                                If eLftMull.MullType <> MullTypes.None Then
                                    bFoundMull = True
                                End If
                            Next
                            If bFoundMull = False Then
                                bLeftWindowExists = True
                            End If
                            bFoundMull = False
                            For Each eRtMull As WeltaRia.Mull In oAWindow.RightMulls
                                If eRtMull.MullType <> MullTypes.None Then
                                    bFoundMull = True
                                End If
                            Next
                            If bFoundMull = False Then
                                bRightWindowExists = True
                            End If
                        Next
                    End If
                End If
            Next
        End If

        'IsVistaLuxeInswingSillandFloorSillMaterialisAluminum
        If bIsWindowWithFloorSill And sSill.StartsWith("Aluminum") And sOperation = "Inswing" Then

            ' Floor sill filler for floor-sill windows with an aluminum inswing sill. This block
            ' is a separate If, so the aluminum inswing branch below also runs for the same
            ' window. The aligned list and mulls are fetched for the "Floor Sill Filler"
            ' description.
            GetAlignedAtSillPartInfo(oWindow, "Floor Sill Filler", bAlignedFrame_WindowList, bAlignedFrame_eMullLeft, bAlignedFrame_eMullRight, bMull1IsSubWindow, bMull2IsSubWindow)

            ' Only the first unit in the aligned list creates the shared part, which avoids one
            ' copy per unit. The Count test also guards the index into the list.
            If bAlignedFrame_WindowList.Count > 0 AndAlso oWindow Is bAlignedFrame_WindowList(0) Then
                Dim bWindowHasLeftAstragal As Boolean = False
                ' An end counts as having an astragal when an aligned mull exists on that side,
                ' when the exterior casing answer is neither "No Casing" nor empty, or when the
                ' mull scan set the matching window-exists flag. This decides how much is trimmed
                ' from the filler.
                If Not bAlignedFrame_eMullLeft Is Nothing Then
                    bWindowHasLeftAstragal = True
                End If
                If bWindowHasLeftAstragal = False Then
                    If Not (sExtFAndSC = "No Casing" Or sExtFAndSC = "") OrElse bLeftWindowExists Then
                        bWindowHasLeftAstragal = True
                    End If
                End If
                Dim bWindowHasRightAstragal As Boolean = False
                If Not bAlignedFrame_eMullRight Is Nothing Then
                    bWindowHasRightAstragal = True
                End If
                If bWindowHasRightAstragal = False Then
                    If Not (sExtFAndSC = "No Casing" Or sExtFAndSC = "") OrElse bRightWindowExists Then
                        bWindowHasRightAstragal = True
                    End If
                End If

                ' The cut length is the aligned span, from the first unit's StartX to the last
                ' unit's EndX. The outswing-style floor sill uses the full span. Otherwise 5/16
                ' inch comes off when both ends have astragals, and 5/32 inch when fewer than two
                ' do. A 72 inch span gives 72, 71.6875 or 71.84375.
                If bIsVistaLuxe2_0OutswingSill Then
                    dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX
                ElseIf bWindowHasLeftAstragal And bWindowHasRightAstragal Then
                    dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX - 0.3125
                Else
                    dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX - 0.15625
                End If

                sPartDescription = "Floor Sill Filler"
                sDescription = sPartDescription
                ' With the outswing-style floor sill, the filler part depends on whether the frame
                ' style is one of the two style values tested. Otherwise one part number is used
                ' for every style.
                If bIsVistaLuxe2_0OutswingSill = True Then
                    If sFrameStyle = "Accent Plus" Or sFrameStyle = "Accent 2.0" Then
                        sPart = "BU738"
                    Else
                        sPart = "BU739"
                    End If
                Else
                    sPart = "BU663"
                End If
                ' Each part's instructions name the "Sill" parent assembly. When several units
                ' share the part, a "Part For Units" entry, built from the aligned list, is also
                ' added. The same pattern repeats for most parts below.
                If bAlignedFrame_WindowList.Count = 1 Then
                    'add to instruction list one item or unit
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                Else
                    'add to instruction list many items or units
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                End If
                oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                oInstructionsTable.Add(New MultilevelBomInstruction("Finish Type", sSillColor_FinishType))
                ' The filler is an aluminum extrusion, colored with the sill color split out
                ' earlier and tagged with the sill finish type.
                CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPart, sPart, sDescription, 1, sSillColor_Color, sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
                ' The same two frame styles, without the outswing-style floor sill, also get a PVC
                ' floor sill filler. It has the same cut length as the aluminum one, a fixed
                ' finish type instruction and the exterior color, and its description is built
                ' from the frame style text.
                If (sFrameStyle = "Accent Plus" Or sFrameStyle = "Accent 2.0") And Not bIsVistaLuxe2_0OutswingSill Then
                    sPartDescription = "Accent Plus Floor Sill Filler"
                    sDescription = sFrameStyle & " Floor Sill Filler"
                    sPart = "B8817"
                    If bAlignedFrame_WindowList.Count = 1 Then
                        'add to instruction list one item or unit
                        oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    Else
                        'add to instruction list many items or units
                        oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                    End If
                    oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Finish Type", "K-Kron2"))
                    CreatePartByLookup(oAssembly, "PVC Component", sPart, sPart, sDescription, 1, sExteriorColor, sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
                End If
            End If
        End If

        'IsVistaLuxeInswingSill
        If sSill.StartsWith("Aluminum") And sOperation = "Inswing" Then
            ' Aluminum inswing sill branch. It produces the basic sill, anchor plate fillers,
            ' astragal seals, sill nosing, sill filler or threshold base/cap, astragal bracket,
            ' interior nosing and the floor-sill parts. This If/ElseIf chain tests the sill
            ' material and final operation, so an aluminum sill with neither operation, or a sill
            ' matching none of the three cases, adds no parts here.
            sPartDescription = "Basic Sill"
            GetAlignedAtSillPartInfo(oWindow, sPartDescription, bAlignedFrame_WindowList, bAlignedFrame_eMullLeft, bAlignedFrame_eMullRight, bMull1IsSubWindow, bMull2IsSubWindow)
            If bAlignedFrame_WindowList.Count > 0 AndAlso oWindow Is bAlignedFrame_WindowList(0) Then

                ' The 2.0 inswing sill picks its basic sill part from the build-up class. The
                ' older sill uses one part for every depth. The placeholder part number is
                ' replaced whenever a build-up flag is set, which is always the case in this
                ' inswing branch.
                If bIsVistaLuxe2_0InswingSill = True Then
                    sPart = "9999"

                    If bInswing_NeedDoubleL_Northern = True Then
                        sPart = "BU724"
                    ElseIf bInswing_NeedSingleL_Northern = True Then
                        sPart = "BU725"
                    ElseIf bInswing_NeedMulledSill_1Piece_Northern = True Then
                        sPart = "BU726"
                    End If

                    ' Steel-mull information for the sub-mull group, which tells which windows
                    ' have an anchor plate recess on their left or right side.
                    Dim oSteelMullInfoForAnchorPlateRecessed As CSSharedFunctions.MilenixSteelMullInfoForAnchorPlateRecessedAtSill = CSSharedFunctions.GetSteelMullInfoForAnchorPlateRecessedAtSill(oSMG)
                    Dim dAnchorPlateNotch As Single = 3

                    ' When the first aligned unit is recessed on its left, or the last on its
                    ' right, a 3 inch anchor plate notch is recorded for that end. The value is
                    ' written both as a number and as a fraction rounded to the nearest 1/64 inch
                    ' with an inch mark.
                    If oSteelMullInfoForAnchorPlateRecessed.WindowsWithRecessOnLeft.Contains(bAlignedFrame_WindowList(0)) Then
                        oInstructionsTable.Add(New MultilevelBomInstruction("Anchor Plate Notch (LOSV)", CStr(dAnchorPlateNotch)))
                        oInstructionsTable.Add(New MultilevelBomInstruction("Anchor Plate Notch (LOSV) (Fractional Inches)", CommonConstants.Num2Frac(MathHelpers.Round(CDbl(dAnchorPlateNotch), 0.015625, GeneralMath.RoundDirection.ToNearest)) & """"))
                    End If
                    If oSteelMullInfoForAnchorPlateRecessed.WindowsWithRecessOnRight.Contains(bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1)) Then
                        oInstructionsTable.Add(New MultilevelBomInstruction("Anchor Plate Notch (ROSV)", CStr(dAnchorPlateNotch)))
                        oInstructionsTable.Add(New MultilevelBomInstruction("Anchor Plate Notch (ROSV) (Fractional Inches)", CommonConstants.Num2Frac(MathHelpers.Round(CDbl(dAnchorPlateNotch), 0.015625, GeneralMath.RoundDirection.ToNearest)) & """"))
                    End If
                Else
                    sPart = "BU657"
                End If

                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, "", sSillColor_Color, sOrientationString, False)

                If bAlignedFrame_WindowList.Count = 1 Then
                    'add to instruction list one item or unit
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                Else
                    'add to instruction list many items or units
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                End If
                oInstructionsTable.Add(New MultilevelBomInstruction("Color", sSillColor_Color))
                oInstructionsTable.Add(New MultilevelBomInstruction("Finish Type", sSillColor_FinishType))

                ' The basic sill is cut to the full aligned span, with no end adjustments. Its
                ' color goes into an instruction and not into the lookup color argument.
                dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX
                oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
                ' For the 2.0 inswing sill, 6 inch pine anchor plate sill filler pieces are added.
                ' iPiecesOfSillFatBar counts how many sets are needed, from 0 to 2, one per
                ' qualifying end.
                If bIsVistaLuxe2_0InswingSill = True Then
                    sPartDescription = "Anchor Plate Sill Filler"
                    dSillCutLength = 6

                    Dim iPiecesOfSillFatBar As Integer = 0

                    ' The left end adds a set when the aligned left mull is a field mull whose
                    ' selected option back-end name contains "Steel Stiffener". The
                    ' SelectedMullOption null test comes before the name is read.
                    If bAlignedFrame_eMullLeft IsNot Nothing Then
                        If bAlignedFrame_eMullLeft.MullType = MullTypes.Field Then
                            If bAlignedFrame_eMullLeft.SelectedMullOption IsNot Nothing Then
                                If bAlignedFrame_eMullLeft.SelectedMullOptionBackendName.Contains("Steel Stiffener") = True Then
                                    iPiecesOfSillFatBar = iPiecesOfSillFatBar + 1
                                End If
                            End If
                        End If
                    End If
                    ' The right end adds a set for a steel-stiffener field mull. For a field mull
                    ' whose option name is exactly "Standard Mull", it checks the windows to the
                    ' right of that mull instead.
                    If bAlignedFrame_eMullRight IsNot Nothing Then
                        If bAlignedFrame_eMullRight.MullType = MullTypes.Field Then
                            If bAlignedFrame_eMullRight.SelectedMullOption IsNot Nothing Then
                                If bAlignedFrame_eMullRight.SelectedMullOptionBackendName.Contains("Steel Stiffener") = True Then
                                    iPiecesOfSillFatBar = iPiecesOfSillFatBar + 1
                                ElseIf bAlignedFrame_eMullRight.SelectedMullOptionBackendName = "Standard Mull" Then
                                    ' Only the first right-hand window whose StartY equals this
                                    ' window's StartY (within SinglesAreEqual) is checked, and the
                                    ' loop then exits. That neighbor adds a set when it is an
                                    ' exterior door or floor-sill window whose derived operation
                                    ' is Inswing and that has the 2.0 inswing sill itself.
                                    For Each rw As WeltaRia.AWindow In bAlignedFrame_eMullRight.RightWindows
                                        If CommonConstants.SinglesAreEqual(oWindow.StartY, rw.StartY) Then
                                            Dim bRightWindowIsExterior As Boolean = CSSharedFunctions.CC_IsExteriorDoor(rw)
                                            Dim bRightWindowIsShortStat As Boolean = CSSharedFunctions.CC_IsWindowWithFloorSill(rw)
                                            Dim sRightHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(rw, "Unit", "Hinging", True)
                                            Dim sRightOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(rw, "Unit", "Operation", True)
                                            Dim sRightSideliteOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(rw, "Unit", "Sidelite Operation", True)
                                            Dim bRightIsVistaLuxe2_0InswingSill As Boolean = CSSharedFunctions.CC_IsVistaLuxe2_0InswingSill(rw)
                                            ' The neighbor's sill and floor-sill answers are read
                                            ' from this window's parent wrapping and gated on this
                                            ' window's floor-sill flag. The neighbor's own answers
                                            ' supply only its operation and sidelite operation,
                                            ' and the same fixed-direct-set flip to Outswing is
                                            ' applied to them.
                                            Dim sRightSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
                                            If bIsWindowWithFloorSill = True Then
                                                Dim sRightFloorSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True)
                                                sRightSill = sRightFloorSill
                                                If sRightFloorSill.StartsWith("Match Aluminum") Then sRightSill = "Aluminum"
                                                If sRightFloorSill.Contains("Inswing") Then
                                                    sRightOperation = "Inswing"
                                                ElseIf sRightFloorSill.Contains("Outswing") Then
                                                    sRightOperation = "Outswing"
                                                End If
                                            End If
                                            If sRightOperation = "Inswing" And sRightSideliteOperation = "Fixed - Direct Set" Then
                                                sRightOperation = "Outswing"
                                            End If
                                            If (bRightWindowIsExterior Or bRightWindowIsShortStat) And sRightOperation = "Inswing" And bRightIsVistaLuxe2_0InswingSill Then
                                                iPiecesOfSillFatBar = iPiecesOfSillFatBar + 1
                                            End If
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                    ' Each counted set emits a fixed mix of pieces by build-up class. Double L
                    ' gives #1 and #2 pieces, single L gives two #1 pieces and a #2 piece, and
                    ' mulled one-piece gives #2 and #3 pieces. With two sets and single L, six 6
                    ' inch pine pieces are created.
                    For i As Integer = 0 To iPiecesOfSillFatBar - 1
                        If bInswing_NeedDoubleL_Northern = True Or bInswing_NeedSingleL_Northern = True Then
                            sPart = "4517"
                            sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription & " #1", "Pine", "", "Left", False)
                            'add to instruction list one item per unit
                            oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                            'add to instruction list many items or units
                            If bAlignedFrame_WindowList.Count > 1 Then
                                oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                            End If
                            oInstructionsTable.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionsTable.Add(New MultilevelBomInstruction("Color", "Unfinished"))
                            oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                            CreatePartByLookup(oAssembly, "Wood Part", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
                        End If
                        If bInswing_NeedSingleL_Northern = True Then
                            sPart = "4517"
                            sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription & " #1", "Pine", "", "Left", False)
                            'add to instruction list one item per unit
                            oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                            'add to instruction list many items or units
                            If bAlignedFrame_WindowList.Count > 1 Then
                                oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                            End If
                            oInstructionsTable.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionsTable.Add(New MultilevelBomInstruction("Color", "Unfinished"))
                            oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                            CreatePartByLookup(oAssembly, "Wood Part", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
                        End If
                        sPart = "4518"
                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription & " #2", "Pine", "", "Left", False)
                        'add to instruction list one item per unit
                        oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        'add to instruction list many items or units
                        If bAlignedFrame_WindowList.Count > 1 Then
                            oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                        End If
                        oInstructionsTable.Add(New MultilevelBomInstruction("Species", "Pine"))
                        oInstructionsTable.Add(New MultilevelBomInstruction("Color", "Unfinished"))
                        oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                        CreatePartByLookup(oAssembly, "Wood Part", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
                        If bInswing_NeedMulledSill_1Piece_Northern = True Then
                            sPart = "4519"
                            sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription & " #3", "Pine", "", "Left", False)
                            'add to instruction list one item per unit
                            oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                            'add to instruction list many items or units
                            If bAlignedFrame_WindowList.Count > 1 Then
                                oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                            End If
                            oInstructionsTable.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionsTable.Add(New MultilevelBomInstruction("Color", "Unfinished"))
                            oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                            CreatePartByLookup(oAssembly, "Wood Part", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
                        End If
                    Next
                End If

            End If

            ' An exterior door with exactly two window sub-units gets a sill track astragal seal
            ' base and a 2.5 inch seal pile. These are not tied to the aligned list, so every such
            ' unit creates its own pair.
            If bIsExteriorDoor = True AndAlso oSubWindows.Count = 2 Then
                oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                CreatePartByLookup(oAssembly, "PVC Component", "BHDDR", "5158810", "Sill Track Astragal Seal Base", 1, "", "Sill Track Astragal Seal Base", sProductSequenceCode, oInstructionsTable, Nothing)

                oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                dSillCutLength = 2.5
                oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                CreatePartByLookup(oAssembly, "Foam", "BFMDR", "5158520", "Sill Track Astragal Seal Pile", 1, "", "Sill Track Astragal Seal Pile", sProductSequenceCode, oInstructionsTable, Nothing)
            End If


            ' Sill nosing for the inswing branch. The 2.0 inswing sill uses one nosing for every
            ' depth, while the older sill picks its nosing from the build-up class.
            sPartDescription = "Sill Nosing"
            GetAlignedAtSillPartInfo(oWindow, sPartDescription, bAlignedFrame_WindowList, bAlignedFrame_eMullLeft, bAlignedFrame_eMullRight, bMull1IsSubWindow, bMull2IsSubWindow)
            If bAlignedFrame_WindowList.Count > 0 AndAlso oWindow Is bAlignedFrame_WindowList(0) Then

                If bIsVistaLuxe2_0InswingSill = True Then
                    sPart = "BU727"
                Else
                    sPart = "9999"
                    If bInswing_NeedDoubleL_Northern = True Then
                        sPart = "BU658"
                    ElseIf bInswing_NeedSingleL_Northern = True Then
                        sPart = "BU659"
                    ElseIf bInswing_NeedMulledSill_1Piece_Northern = True Then
                        sPart = "BU660"
                    End If
                End If

                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, "", sSillColor_Color, sOrientationString, False)

                If bAlignedFrame_WindowList.Count = 1 Then
                    'add to instruction list one item or unit
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                Else
                    'add to instruction list many items or units
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                    ' When the shared nosing spans several units and the aligned list contains a
                    ' field mull, the part is flagged as a loose sill part.
                    If GetAlignedAtSillPartInfo_CheckIfWindowListContainsFieldMull(bAlignedFrame_WindowList) = True Then
                        oInstructionsTable.Add(New MultilevelBomInstruction("Loose Sill Parts", "Yes"))
                    End If
                End If
                oInstructionsTable.Add(New MultilevelBomInstruction("Color", sSillColor_Color))
                oInstructionsTable.Add(New MultilevelBomInstruction("Finish Type", sSillColor_FinishType))

                ' Each end adds the full width of its aligned mull, but only when that mull is
                ' flagged as a sub-window mull. Those extensions are also written as separate left
                ' and right instructions, in decimal and in fractions rounded to 1/64 inch. For
                ' example, a 70 inch span with a 1.5 inch left sub-window mull gives a 71.5 inch
                ' nosing.
                dLargerExtensionLOS = 0
                dLargerExtensionROS = 0
                If Not bAlignedFrame_eMullLeft Is Nothing Then
                    If bMull1IsSubWindow = True Then
                        dLargerExtensionLOS = bAlignedFrame_eMullLeft.Width
                    End If
                End If

                If Not bAlignedFrame_eMullRight Is Nothing Then
                    If bMull2IsSubWindow = True Then
                        dLargerExtensionROS = bAlignedFrame_eMullRight.Width
                    End If
                End If

                If dLargerExtensionLOS > 0 Then
                    oInstructionsTable.Add(New MultilevelBomInstruction("Extended Sill Nosing (LOSV)", CStr(dLargerExtensionLOS)))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Extended Sill Nosing (LOSV) (Fractional Inches)", CommonConstants.Num2Frac(MathHelpers.Round(CDbl(dLargerExtensionLOS), 0.015625, GeneralMath.RoundDirection.ToNearest)) & """"))
                End If

                If dLargerExtensionROS > 0 Then
                    oInstructionsTable.Add(New MultilevelBomInstruction("Extended Sill Nosing (ROSV)", CStr(dLargerExtensionROS)))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Extended Sill Nosing (ROSV) (Fractional Inches)", CommonConstants.Num2Frac(MathHelpers.Round(CDbl(dLargerExtensionROS), 0.015625, GeneralMath.RoundDirection.ToNearest)) & """"))
                End If

                dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX + dLargerExtensionLOS + dLargerExtensionROS
                oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
            End If


            ' An all-stat exterior door gets a geometry-based sill filler instead of a cut-to-span
            ' part. The offsets depend on the sill type and are handed to
            ' CreatePartGeoBOM_GetCompSettings, and the segment geometry decides the result.
            If bIsExteriorDoor And bIsAllStat Then
                sPartDescription = "Sill Filler"
                dExtJambWidthLeft = 0
                dExtJambWidthRight = 0
                dExtJambExtensionLeft = 0
                dExtJambExtensionRight = 0

                ' The 2.0 inswing sill picks by complementary flag and frame thickness (2 1/8 or 2
                ' 1/4 inch frames get the thicker variants). Its jamb width offsets are -0.875 per
                ' side, or -0.75 for complementary units. The older sill uses only a single right
                ' extension value and leaves the other offsets at zero.
                If bIsVistaLuxe2_0InswingSill = True Then
                    If bIsComplementaryProducts = True Then
                        sPart = "4543"
                    Else
                        sPart = "4525"
                    End If
                    If sFrameThickness = "2 1/8""" Or sFrameThickness = "2 1/4""" Then
                        If bIsComplementaryProducts = True Then
                            sPart = "4545"
                        Else
                            sPart = "4526"
                        End If
                    End If
                    dExtJambExtensionRight = 0.43
                    dExtJambExtensionLeft = -0.533
                    dExtJambWidthLeft = -0.875
                    dExtJambWidthRight = -0.875
                    If bIsComplementaryProducts = True Then
                        dExtJambWidthLeft = -0.75
                        dExtJambWidthRight = -0.75
                    End If
                Else
                    sPart = "4514"
                    If sFrameThickness = "2 1/8""" Or sFrameThickness = "2 1/4""" Then
                        sPart = "4515"
                    End If
                    dExtJambExtensionRight = 1.194
                End If

                ' The filler uses the threshold species and interior finish color. The "SL" code
                ' and the offsets passed positionally below are interpreted by the shared geometry
                ' helper.
                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, sFrameSpeciesFRMT, "", sOrientationString, False)
                oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                oInstructionsTable.Add(New MultilevelBomInstruction("Species", sFrameSpeciesFRMT))
                oInstructionsTable.Add(New MultilevelBomInstruction("Color", sFinishColor_Int))

                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dExtJambExtensionRight, 0, 0, 0, dExtJambExtensionLeft, dExtJambWidthLeft, 0, dExtJambWidthRight, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oPartSettings)
                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sPart, "Wood Part", sPartDescription, 0, oPartSettings, oWindow, oAssembly, oSegs, oSeg, oInstructionsTable)

            End If

            ' The threshold base is skipped only for an all-stat exterior door with the older
            ' sill, which already received the sill filler above. A 2.0 all-stat door gets both
            ' the sill filler and the threshold base.
            If Not (bIsExteriorDoor And bIsAllStat And Not bIsVistaLuxe2_0InswingSill) Then
                sPartDescription = "Threshold Base"

                GetAlignedAtSillPartInfo(oWindow, sPartDescription, bAlignedFrame_WindowList, bAlignedFrame_eMullLeft, bAlignedFrame_eMullRight, bMull1IsSubWindow, bMull2IsSubWindow)
                If bAlignedFrame_WindowList.Count > 0 AndAlso oWindow Is bAlignedFrame_WindowList(0) Then

                    ' Part choice: for the 2.0 sill, a 2 1/8 or 2 1/4 inch frame selects by
                    ' complementary flag, and any other frame keeps the default 2.0 base. The
                    ' older sill has a standard base and a thick-frame base.
                    If bIsVistaLuxe2_0InswingSill = True Then
                        sPart = "4521"
                        If sFrameThickness = "2 1/8""" Or sFrameThickness = "2 1/4""" Then
                            If bIsComplementaryProducts = True Then
                                sPart = "4525"
                            Else
                                sPart = "4522"
                            End If
                        End If
                    Else
                        sPart = "2609"
                        If sFrameThickness = "2 1/8""" Or sFrameThickness = "2 1/4""" Then
                            sPart = "2610"
                        End If
                    End If

                    sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, sFrameSpeciesFRMT, "", sOrientationString, False)

                    If bAlignedFrame_WindowList.Count = 1 Then
                        'add to instruction list one item or unit
                        oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    Else
                        'add to instruction list many items or units
                        oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                    End If
                    oInstructionsTable.Add(New MultilevelBomInstruction("Species", sFrameSpeciesFRMT))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Color", sFinishColor_Int))

                    ' The threshold base is cut to the full aligned span, with no end offsets.
                    dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX
                    oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                    CreatePartByLookup(oAssembly, "Wood Part", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
                End If
            End If

            ' The threshold cap is made only for the 2.0 inswing sill, and not for all-stat
            ' exterior doors.
            If Not (bIsExteriorDoor And bIsAllStat) And bIsVistaLuxe2_0InswingSill Then
                sPartDescription = "Threshold Cap"

                GetAlignedAtSillPartInfo(oWindow, sPartDescription, bAlignedFrame_WindowList, bAlignedFrame_eMullLeft, bAlignedFrame_eMullRight, bMull1IsSubWindow, bMull2IsSubWindow)

                If bAlignedFrame_WindowList.Count > 0 AndAlso oWindow Is bAlignedFrame_WindowList(0) Then
                    sPart = "4523"

                    If sFrameThickness = "2 1/8""" Or sFrameThickness = "2 1/4""" Then
                        If bIsComplementaryProducts = True Then
                            sPart = "4544"
                        Else
                            sPart = "4524"
                        End If
                    End If

                    sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, sFrameSpeciesFRMT, "", sOrientationString, False)

                    If bAlignedFrame_WindowList.Count = 1 Then
                        'add to instruction list one item or unit
                        oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    Else
                        'add to instruction list many items or units
                        oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                    End If
                    oInstructionsTable.Add(New MultilevelBomInstruction("Species", sFrameSpeciesFRMT))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Color", sFinishColor_Int))

                    ' Each end of the cap is pulled in 7/8 inch. For complementary units, an end
                    ' whose outer unit is an exterior door is pulled in 3/4 inch instead. A 72
                    ' inch span gives 70.25, or 70.5 when both ends are complementary doors.
                    dExtJambWidthLeft = -0.875
                    dExtJambWidthRight = -0.875

                    If bIsComplementaryProducts = True Then
                        If CSSharedFunctions.CC_IsExteriorDoor(bAlignedFrame_WindowList(0)) = True Then
                            dExtJambWidthLeft = -0.75
                        End If

                        If CSSharedFunctions.CC_IsExteriorDoor(bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1)) = True Then
                            dExtJambWidthRight = -0.75
                        End If
                    End If

                    dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX + dExtJambWidthLeft + dExtJambWidthRight
                    oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                    CreatePartByLookup(oAssembly, "Wood Part", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)

                End If
            End If

            ' A non-all-stat exterior door gets an astragal sill seal bracket whose model depends
            ' on the hinging answer, with one model each for "AL" and "AR". Any other hinging
            ' value adds no bracket.
            If bIsExteriorDoor And Not bIsAllStat Then
                sModels = ""
                If sHinging = "AL" Then
                    sModels = "5157630"
                End If
                If sHinging = "AR" Then
                    sModels = "5159000"
                End If
                If sModels <> "" Then
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    CreatePartByLookup(oAssembly, "Hardware", "BHDDR", sModels, "Astragal Sill Seal Bracket", 1, "", "Astragal Sill Seal Bracket", sProductSequenceCode, oInstructionsTable, Nothing)
                End If

            End If
            ' Interior nosing color: a stain or unfinished interior finish is kept as is, and any
            ' other finish becomes "Double Coat Clear".
            Dim sFCNosing As String = ""
            If sFinishColor_Int.Contains("Stain") Or sFinishColor_Int.Contains("Unfinished") Then
                sFCNosing = sFinishColor_Int
            Else
                sFCNosing = "Double Coat Clear"
            End If
            ' For the 2.0 inswing sill, the interior sill nosing is cut to the full aligned span
            ' and carries a list of screw hole positions.
            If bIsVistaLuxe2_0InswingSill Then
                sPartDescription = "Interior Sill Nosing"

                GetAlignedAtSillPartInfo(oWindow, sPartDescription, bAlignedFrame_WindowList, bAlignedFrame_eMullLeft, bAlignedFrame_eMullRight, bMull1IsSubWindow, bMull2IsSubWindow)
                If bAlignedFrame_WindowList.Count > 0 AndAlso oWindow Is bAlignedFrame_WindowList(0) Then
                    sPart = "4520"

                    sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, sFrameSpeciesFRMT, "", sOrientationString, False)

                    If bAlignedFrame_WindowList.Count = 1 Then
                        'add to instruction list one item or unit
                        oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    Else
                        'add to instruction list many items or units
                        oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                        If GetAlignedAtSillPartInfo_CheckIfWindowListContainsFieldMull(bAlignedFrame_WindowList) = True Then
                            oInstructionsTable.Add(New MultilevelBomInstruction("Loose Sill Parts", "Yes"))
                        End If
                    End If
                    oInstructionsTable.Add(New MultilevelBomInstruction("Species", sFrameSpeciesFRMT))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Color", sFCNosing))
                    dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX

                    oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                    'Now get the screw locations along the sill nosing - to do this we need to loop through each window
                    Dim dWindowLocationsToSort As New List(Of Single)
                    ' Each unit contributes screw points 4 inches in from its own StartX and EndX.
                    ' Units that are two panels wide, or wider than 44 inches, add two more points
                    ' from each end, at one and two times an inset. All other units add one point
                    ' at their center.
                    Dim dAdditonalDistanceFromEnds As Single = 4.0 'in inches
                    For Each oBAFWindow As WeltaRia.AWindow In bAlignedFrame_WindowList
                        Dim dPanelsWide As Single = 0
                        ' Panels wide comes from the parent windowset's layout question when both
                        ' exist, and stays 0 otherwise, so such units rely only on the 44 inch
                        ' width test.
                        If oBAFWindow.ParentWindowset IsNot Nothing AndAlso oBAFWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then dPanelsWide = oBAFWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue

                        Dim dLeftStartOfWindow As Single = oBAFWindow.StartX + dAdditonalDistanceFromEnds
                        Dim dRightEndOfWindow As Single = oBAFWindow.EndX - dAdditonalDistanceFromEnds
                        dWindowLocationsToSort.Add(dLeftStartOfWindow)
                        dWindowLocationsToSort.Add(dRightEndOfWindow)
                        If dPanelsWide = 2 Or oBAFWindow.Width > 44 Then
                            Dim dAdditionalInsetForEndMulls As Single = 0
                            ' The inset grows with unit width: 8 1/4 below 55 7/32, 10 5/8 below
                            ' 61 7/32, 11 7/16 below 63 7/32, and 13 1/32 otherwise. A 50 inch
                            ' unit at StartX 0 gives points 4, 12.25, 20.5, 29.5, 37.75 and 46.
                            Select Case oBAFWindow.Width
                                Case Is < 55 + (7 / 32)
                                    dAdditionalInsetForEndMulls = 8 + (1 / 4)
                                Case Is < 61 + (7 / 32)
                                    dAdditionalInsetForEndMulls = 10 + (5 / 8)
                                Case Is < 63 + (7 / 32)
                                    dAdditionalInsetForEndMulls = 11 + (7 / 16)
                                Case Else
                                    dAdditionalInsetForEndMulls = 13 + (1 / 32)
                            End Select

                            dWindowLocationsToSort.Add(dLeftStartOfWindow + dAdditionalInsetForEndMulls)
                            dWindowLocationsToSort.Add(dLeftStartOfWindow + (dAdditionalInsetForEndMulls * 2))
                            dWindowLocationsToSort.Add(dRightEndOfWindow - (dAdditionalInsetForEndMulls * 2))
                            dWindowLocationsToSort.Add(dRightEndOfWindow - dAdditionalInsetForEndMulls)
                        Else
                            dWindowLocationsToSort.Add(dLeftStartOfWindow + (dRightEndOfWindow - dLeftStartOfWindow) / 2)
                        End If
                    Next
                    ' The sort must run before the offset so the positions read left to right
                    ' across all units. Subtracting the first unit's StartX then measures each
                    ' point from the start of the nosing. For example, a 36 inch unit starting at
                    ' X=10 gives 4, 18 and 32.
                    dWindowLocationsToSort.Sort()

                    'locations are measured from the start of the sill nosing
                    For iLoop1 As Integer = 0 To dWindowLocationsToSort.Count - 1
                        dWindowLocationsToSort(iLoop1) = dWindowLocationsToSort(iLoop1) - bAlignedFrame_WindowList(0).StartX
                    Next

                    If dWindowLocationsToSort.Count > 0 Then
                        Dim sScrewLocationsInInchesForPewMachines As String = ""

                        For Each sorted As Single In dWindowLocationsToSort
                            If sScrewLocationsInInchesForPewMachines <> "" Then
                                sScrewLocationsInInchesForPewMachines = sScrewLocationsInInchesForPewMachines & ", "
                            End If
                            ' Each position is rounded to the nearest 1/64 inch, given an inch
                            ' mark and joined with ", ". The list follows a fixed hole size and
                            ' orientation prefix in the instruction.
                            sScrewLocationsInInchesForPewMachines = sScrewLocationsInInchesForPewMachines & CStr(MathHelpers.Round(CDbl(sorted), 0.015625, GeneralMath.RoundDirection.ToNearest)) & """"
                        Next
                        oInstructionsTable.Add(New MultilevelBomInstruction("Screw Hole Locations", "0.172 Diameter Thru Hole, 0.344 Diameter Countersink (From R>L ISV); " & sScrewLocationsInInchesForPewMachines))
                    End If

                    CreatePartByLookup(oAssembly, "Wood Part", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
                End If
            End If

            ' Floor-sill windows in the inswing branch also get the door sill filler and the floor
            ' sill extension jamb parts, plus an extension jamb filler for the two deeper
            ' build-ups.
            If bIsWindowWithFloorSill = True Then

                ' The door sill filler is skipped only when the outswing-style floor sill, the
                ' double L build-up and a non-complementary unit all hold. A complementary double
                ' L unit still gets it.
                If Not (bIsVistaLuxe2_0OutswingSill And bInswing_NeedDoubleL_Northern) Or (bIsComplementaryProducts And bInswing_NeedDoubleL_Northern) Then
                    sPartDescription = "Door Sill Filler"

                    GetAlignedAtSillPartInfo(oWindow, sPartDescription, bAlignedFrame_WindowList, bAlignedFrame_eMullLeft, bAlignedFrame_eMullRight, bMull1IsSubWindow, bMull2IsSubWindow)
                    If bAlignedFrame_WindowList.Count > 0 AndAlso oWindow Is bAlignedFrame_WindowList(0) Then
                        sPart = "9999"
                        ' Part choice follows build-up class, with the outswing-style floor sill
                        ' and complementary flag picking variants for single L and mulled. Double
                        ' L varies only with the complementary flag.
                        If bInswing_NeedDoubleL_Northern = True Then
                            If bIsComplementaryProducts = True Then
                                sPart = "2892"
                            Else
                                sPart = "9843"
                            End If
                        ElseIf bInswing_NeedSingleL_Northern = True Then
                            If bIsVistaLuxe2_0OutswingSill = True Then
                                If bIsComplementaryProducts = True Then
                                    sPart = "2543"
                                Else
                                    sPart = "2538"
                                End If
                            Else
                                sPart = "9844"
                            End If
                        ElseIf bInswing_NeedMulledSill_1Piece_Northern = True Then
                            If bIsVistaLuxe2_0OutswingSill = True Then
                                If bIsComplementaryProducts = True Then
                                    sPart = "2544"
                                Else
                                    sPart = "2539"
                                End If
                            Else
                                sPart = "9845"
                            End If
                        End If

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, "Pine", "", sOrientationString, False)

                        If bAlignedFrame_WindowList.Count = 1 Then
                            'add to instruction list one item or unit
                            oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        Else
                            'add to instruction list many items or units
                            oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                            oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                        End If
                        oInstructionsTable.Add(New MultilevelBomInstruction("Species", "Pine"))
                        oInstructionsTable.Add(New MultilevelBomInstruction("Color", "Unfinished"))

                        ' The door sill filler is 2 inches shorter than the aligned span, so a 72
                        ' inch span gives 70.
                        dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX - 2
                        oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                        CreatePartByLookup(oAssembly, "Wood Part", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)

                    End If
                End If

                ' Part choice follows build-up class. Double L also splits by ADA compliance and
                ' the outswing-style floor sill, while the other classes split only by
                ' complementary flag. A non-ADA double L jamb appends " (Shallow)" only to the
                ' name passed to GetAlignedAtSillPartInfo, and the part description keeps the base
                ' name.
                sPartDescription = "Floor Sill Extension Jamb"
                Dim sXJBforExtJamb As String = sPartDescription
                sPart = "9999"
                If bInswing_NeedDoubleL_Northern = True Then
                    If bADACompliant = True Then
                        If bIsVistaLuxe2_0OutswingSill = True Then
                            If bIsComplementaryProducts = True Then
                                sPart = "4542"
                            Else
                                sPart = "4535"
                            End If
                        Else
                            sPart = "4512"
                        End If
                    Else
                        If bIsVistaLuxe2_0OutswingSill = True Then
                            If bIsComplementaryProducts = True Then
                                sPart = "4538"
                            Else
                                sPart = "4533"
                            End If
                        Else
                            sPart = "4505"
                        End If
                        sXJBforExtJamb = sXJBforExtJamb & " (Shallow)"
                    End If
                ElseIf bInswing_NeedSingleL_Northern = True Then
                    If bIsComplementaryProducts = True Then
                        sPart = "4539"
                    Else
                        sPart = "4506"
                    End If
                ElseIf bInswing_NeedMulledSill_1Piece_Northern = True Then
                    If bIsComplementaryProducts = True Then
                        sPart = "4540"
                    Else
                        sPart = "4507"
                    End If
                End If

                ' The extension jamb uses the interior species and finish and is pulled in 7/8
                ' inch at each end. A 72 inch span gives 70.25.
                GetAlignedAtSillPartInfo(oWindow, sXJBforExtJamb, bAlignedFrame_WindowList, bAlignedFrame_eMullLeft, bAlignedFrame_eMullRight, bMull1IsSubWindow, bMull2IsSubWindow)
                If bAlignedFrame_WindowList.Count > 0 AndAlso oWindow Is bAlignedFrame_WindowList(0) Then
                    'update bom list
                    sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, sInteriorSpecies, "", sOrientationString, False)

                    If bAlignedFrame_WindowList.Count = 1 Then
                        'add to instruction list one item or unit
                        oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    Else
                        'add to instruction list many items or units
                        oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                    End If

                    oInstructionsTable.Add(New MultilevelBomInstruction("Species", sInteriorSpecies))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Color", sFinishColor_Int))

                    dExtJambWidthLeft = -0.875
                    dExtJambWidthRight = -0.875
                    dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX + dExtJambWidthLeft + dExtJambWidthRight

                    oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                    CreatePartByLookup(oAssembly, "Wood Part", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)

                End If

                ' The extension jamb filler is added only for the single L and mulled build-ups.
                ' Its part depends on the outswing-style floor sill and complementary flags, and
                ' it uses the same 7/8 inch end pull-in as the jamb.
                If bInswing_NeedSingleL_Northern Or bInswing_NeedMulledSill_1Piece_Northern Then
                    sPartDescription = "Floor Sill Extension Jamb Filler"
                    GetAlignedAtSillPartInfo(oWindow, sPartDescription, bAlignedFrame_WindowList, bAlignedFrame_eMullLeft, bAlignedFrame_eMullRight, bMull1IsSubWindow, bMull2IsSubWindow)

                    If bAlignedFrame_WindowList.Count > 0 AndAlso oWindow Is bAlignedFrame_WindowList(0) Then
                        If bIsVistaLuxe2_0OutswingSill = True Then
                            If bIsComplementaryProducts = True Then
                                sPart = "4541"
                            Else
                                sPart = "4534"
                            End If
                        Else
                            sPart = "4508"
                        End If

                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, sInteriorSpecies, "", sOrientationString, False)

                        If bAlignedFrame_WindowList.Count = 1 Then
                            'add to instruction list one item or unit
                            oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        Else
                            'add to instruction list many items or units
                            oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                            oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                        End If
                        oInstructionsTable.Add(New MultilevelBomInstruction("Species", sInteriorSpecies))
                        oInstructionsTable.Add(New MultilevelBomInstruction("Color", sFinishColor_Int))

                        dExtJambWidthLeft = -0.875
                        dExtJambWidthRight = -0.875
                        dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX + dExtJambWidthLeft + dExtJambWidthRight
                        oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                        CreatePartByLookup(oAssembly, "Wood Part", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
                    End If
                End If
            End If

        ElseIf sSill.StartsWith("Aluminum") And sOperation = "Outswing" Then

            ' Aluminum outswing sill branch. It produces the sill sub base, floor sill base
            ' filler, bumper sill, sill nosing, frame expander, threshold, interior nosing,
            ' weatherstrip and, for floor-sill windows, the extension jamb. The wood sub base and
            ' base filler take the mapped exterior species.
            sPartDescription = "Sill Sub Base"
            GetAlignedAtSillPartInfo(oWindow, sPartDescription, bAlignedFrame_WindowList, bAlignedFrame_eMullLeft, bAlignedFrame_eMullRight, bMull1IsSubWindow, bMull2IsSubWindow)
            If bAlignedFrame_WindowList.Count > 0 AndAlso oWindow Is bAlignedFrame_WindowList(0) Then
                If bIsComplementaryProducts = True Then
                    sPart = "2884"
                Else
                    sPart = "2599"
                End If

                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, sFrameSpeciesinInchesForExt, "", sOrientationString, False)

                If bAlignedFrame_WindowList.Count = 1 Then
                    'add to instruction list one item or unit
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                Else
                    'add to instruction list many items or units
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                End If
                oInstructionsTable.Add(New MultilevelBomInstruction("Species", sFrameSpeciesinInchesForExt))
                dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX
                oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                CreatePartByLookup(oAssembly, "Wood Part", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
            End If

            ' The floor sill base filler has a single part number and is cut to the full aligned
            ' span. It is made for every outswing aluminum sill, not only floor-sill windows.
            sPartDescription = "Floor Sill Base Filler"
            GetAlignedAtSillPartInfo(oWindow, sPartDescription, bAlignedFrame_WindowList, bAlignedFrame_eMullLeft, bAlignedFrame_eMullRight, bMull1IsSubWindow, bMull2IsSubWindow)

            If bAlignedFrame_WindowList.Count > 0 AndAlso oWindow Is bAlignedFrame_WindowList(0) Then
                sPart = "2891"
                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, sFrameSpeciesinInchesForExt, "", sOrientationString, False)

                If bAlignedFrame_WindowList.Count = 1 Then
                    'add to instruction list one item or unit
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                Else
                    'add to instruction list many items or units
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                End If
                oInstructionsTable.Add(New MultilevelBomInstruction("Species", sFrameSpeciesinInchesForExt))
                dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX
                oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                CreatePartByLookup(oAssembly, "Wood Part", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
            End If


            ' The bumper sill has a default part. Floor-sill windows switch to one of two
            ' floor-sill variants, depending on whether the frame style is one of the two style
            ' values tested.
            sPartDescription = "Bumper Sill"
            GetAlignedAtSillPartInfo(oWindow, sPartDescription, bAlignedFrame_WindowList, bAlignedFrame_eMullLeft, bAlignedFrame_eMullRight, bMull1IsSubWindow, bMull2IsSubWindow)
            If bAlignedFrame_WindowList.Count > 0 AndAlso oWindow Is bAlignedFrame_WindowList(0) Then

                sPart = "B1020"
                If bIsWindowWithFloorSill = True Then
                    If sFrameStyle = "Accent Plus" Or sFrameStyle = "Accent 2.0" Then
                        sPart = "BU732"
                    Else
                        sPart = "BU731"
                    End If
                End If

                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, "", sSillColor_Color, sOrientationString, False)

                If bAlignedFrame_WindowList.Count = 1 Then
                    'add to instruction list one item or unit
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                Else
                    'add to instruction list many items or units
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                End If
                oInstructionsTable.Add(New MultilevelBomInstruction("Color", sSillColor_Color))
                oInstructionsTable.Add(New MultilevelBomInstruction("Finish Type", sSillColor_FinishType))
                dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX
                oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
            End If


            ' The outswing nosing part depends only on the complementary flag. Its length rules
            ' match the inswing nosing: the full span plus the width of each aligned mull flagged
            ' as a sub-window mull.
            sPartDescription = "Sill Nosing"
            GetAlignedAtSillPartInfo(oWindow, sPartDescription, bAlignedFrame_WindowList, bAlignedFrame_eMullLeft, bAlignedFrame_eMullRight, bMull1IsSubWindow, bMull2IsSubWindow)
            If bAlignedFrame_WindowList.Count > 0 AndAlso oWindow Is bAlignedFrame_WindowList(0) Then

                If bIsComplementaryProducts = True Then
                    sPart = "B1024"
                Else
                    sPart = "BU658"
                End If

                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, "", sSillColor_Color, sOrientationString, False)

                If bAlignedFrame_WindowList.Count = 1 Then
                    'add to instruction list one item or unit
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                Else
                    'add to instruction list many items or units
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                End If
                oInstructionsTable.Add(New MultilevelBomInstruction("Color", sSillColor_Color))
                oInstructionsTable.Add(New MultilevelBomInstruction("Finish Type", sSillColor_FinishType))

                dLargerExtensionLOS = 0
                dLargerExtensionROS = 0
                If Not bAlignedFrame_eMullLeft Is Nothing Then
                    If bMull1IsSubWindow = True Then
                        dLargerExtensionLOS = bAlignedFrame_eMullLeft.Width
                    End If
                End If

                If Not bAlignedFrame_eMullRight Is Nothing Then
                    If bMull2IsSubWindow = True Then
                        dLargerExtensionROS = bAlignedFrame_eMullRight.Width
                    End If
                End If

                If dLargerExtensionLOS > 0 Then
                    oInstructionsTable.Add(New MultilevelBomInstruction("Extended Sill Nosing (LOSV)", CStr(dLargerExtensionLOS)))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Extended Sill Nosing (LOSV) (Fractional Inches)", CommonConstants.Num2Frac(MathHelpers.Round(CDbl(dLargerExtensionLOS), 0.015625, GeneralMath.RoundDirection.ToNearest)) & """"))
                End If

                If dLargerExtensionROS > 0 Then
                    oInstructionsTable.Add(New MultilevelBomInstruction("Extended Sill Nosing (ROSV)", CStr(dLargerExtensionROS)))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Extended Sill Nosing (ROSV) (Fractional Inches)", CommonConstants.Num2Frac(MathHelpers.Round(CDbl(dLargerExtensionROS), 0.015625, GeneralMath.RoundDirection.ToNearest)) & """"))
                End If

                dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX + dLargerExtensionLOS + dLargerExtensionROS
                oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
            End If


            sPartDescription = "Sill Frame Expander"
            GetAlignedAtSillPartInfo(oWindow, sPartDescription, bAlignedFrame_WindowList, bAlignedFrame_eMullLeft, bAlignedFrame_eMullRight, bMull1IsSubWindow, bMull2IsSubWindow)

            If bAlignedFrame_WindowList.Count > 0 AndAlso oWindow Is bAlignedFrame_WindowList(0) Then
                sPart = "BU836"

                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, "", sSillColor_Color, sOrientationString, False)

                If bAlignedFrame_WindowList.Count = 1 Then
                    'add to instruction list one item or unit
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                Else
                    'add to instruction list many items or units
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                End If
                oInstructionsTable.Add(New MultilevelBomInstruction("Color", sSillColor_Color))
                oInstructionsTable.Add(New MultilevelBomInstruction("Finish Type", sSillColor_FinishType))
                ' An end of the frame expander is trimmed when an aligned mull is on that side,
                ' when exterior casing is present, or when the mull scan set that side's
                ' window-exists flag. This mirrors the astragal test of the floor sill filler.
                Dim bLeftWindowIsStatCar As Boolean = False
                If bAlignedFrame_eMullLeft IsNot Nothing Then
                    bLeftWindowIsStatCar = True
                End If
                If bLeftWindowIsStatCar = False Then
                    If Not (sExtFAndSC = "No Casing" Or sExtFAndSC = "") OrElse bLeftWindowExists Then
                        bLeftWindowIsStatCar = True
                    End If
                End If
                Dim bRightWindowIsStatCar As Boolean = False
                If bAlignedFrame_eMullRight IsNot Nothing Then
                    bRightWindowIsStatCar = True
                End If
                If bRightWindowIsStatCar = False Then
                    If Not (sExtFAndSC = "No Casing" Or sExtFAndSC = "") OrElse bRightWindowExists Then
                        bRightWindowIsStatCar = True
                    End If
                End If
                ' Each trimmed end removes 5/32 inch. A 60 inch span trimmed at both ends gives
                ' 59.6875, and with no trimmed ends it stays 60.
                Dim dExtensionLeft, dExtensionRight As Single
                dExtensionLeft = 0
                dExtensionRight = 0
                If bLeftWindowIsStatCar = True Then
                    dExtensionLeft = -0.15625
                End If
                If bRightWindowIsStatCar = True Then
                    dExtensionRight = -0.15625
                End If
                dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX + dExtensionLeft + dExtensionRight
                oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
            End If


            sPartDescription = "Threshold"
            GetAlignedAtSillPartInfo(oWindow, sPartDescription, bAlignedFrame_WindowList, bAlignedFrame_eMullLeft, bAlignedFrame_eMullRight, bMull1IsSubWindow, bMull2IsSubWindow)

            If bAlignedFrame_WindowList.Count > 0 AndAlso oWindow Is bAlignedFrame_WindowList(0) Then
                ' Part choice is made in order, and a later rule overrides an earlier one. First
                ' come the complementary parts (the 2 1/4 inch frame has its own) or the standard
                ' part. An all-stat exterior door without a fixed direct-set sidelite then gets
                ' its own part. Floor-sill windows override last: non-complementary units always
                ' take the floor-sill part, and complementary units switch only for a 1 3/4 or 2
                ' 1/4 inch frame.
                If bIsComplementaryProducts = True Then
                    sPart = "2885"
                    If sFrameThickness = "2 1/4""" Then
                        sPart = "2886"
                    End If
                Else
                    sPart = "2603"
                End If

                If bIsExteriorDoor AndAlso bIsAllStat And sSideliteOperation <> "Fixed - Direct Set" Then
                    sPart = "2602"
                End If

                If bIsWindowWithFloorSill = True Then
                    If bIsComplementaryProducts = True Then
                        If sOperation = "Outswing" And sFrameThickness = "1 3/4""" Then
                            sPart = "2887"
                        ElseIf sOperation = "Outswing" And sFrameThickness = "2 1/4""" Then
                            sPart = "2888"
                        End If
                    Else
                        sPart = "2505"
                    End If
                End If

                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, sFrameSpeciesFRMT, "", sOrientationString, False)

                If bAlignedFrame_WindowList.Count = 1 Then
                    'add to instruction list one item or unit
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                Else
                    'add to instruction list many items or units
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                End If
                oInstructionsTable.Add(New MultilevelBomInstruction("Species", sFrameSpeciesFRMT))
                oInstructionsTable.Add(New MultilevelBomInstruction("Color", sFinishColor_Int))

                ' Ends start 7/8 inch in, and complementary units whose end unit is an exterior
                ' door use 1 1/16. An end whose aligned mull has "Basic" interior casing instead
                ' adds half the mull width when the mull is a sub-window mull, or uses zero
                ' otherwise. For example, a 72 inch span with a 1.5 inch basic sub-window mull on
                ' the left gives 72 + 0.75 - 0.875 = 71.875.
                dExtJambWidthLeft = -0.875
                dExtJambWidthRight = -0.875
                If bIsComplementaryProducts = True Then
                    If CSSharedFunctions.CC_IsExteriorDoor(bAlignedFrame_WindowList(0)) = True Then
                        dExtJambWidthLeft = -1.0625
                    End If

                    If CSSharedFunctions.CC_IsExteriorDoor(bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1)) = True Then
                        dExtJambWidthRight = -1.0625
                    End If
                End If

                If Not bAlignedFrame_eMullLeft Is Nothing AndAlso dictMIJCI.ContainsKey(bAlignedFrame_eMullLeft) AndAlso dictMIJCI(bAlignedFrame_eMullLeft).ToString.StartsWith("Basic") Then
                    If bMull1IsSubWindow = True Then
                        dExtJambWidthLeft = bAlignedFrame_eMullLeft.Width / 2
                    Else
                        dExtJambWidthLeft = 0
                    End If
                End If
                If Not bAlignedFrame_eMullRight Is Nothing AndAlso dictMIJCI.ContainsKey(bAlignedFrame_eMullRight) AndAlso dictMIJCI(bAlignedFrame_eMullRight).ToString.StartsWith("Basic") Then
                    If bMull2IsSubWindow = True Then
                        dExtJambWidthRight = bAlignedFrame_eMullRight.Width / 2
                    Else
                        dExtJambWidthRight = 0
                    End If
                End If
                dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX + dExtJambWidthLeft + dExtJambWidthRight
                oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                CreatePartByLookup(oAssembly, "Wood Part", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
            End If


            ' The outswing interior sill nosing is made once per aligned run. The scan below finds
            ' the first unit in the list that is an exterior door or has a floor sill, and only
            ' that unit creates the nosing. If no unit qualifies the flag stays true, so each unit
            ' that reaches here creates it.
            sPartDescription = "Interior Sill Nosing"
            GetAlignedAtSillPartInfo(oWindow, sPartDescription, bAlignedFrame_WindowList, bAlignedFrame_eMullLeft, bAlignedFrame_eMullRight, bMull1IsSubWindow, bMull2IsSubWindow)
            'the first exterior door or window with floor sill in the list creates the nosing
            Dim bWindowIsExteriorDoororWindowWithFloorSill As Boolean = True
            For Each oBAFWindow As AWindow In bAlignedFrame_WindowList
                If CSSharedFunctions.CC_IsExteriorDoor(oBAFWindow) Or CSSharedFunctions.CC_IsWindowWithFloorSill(oBAFWindow) Then
                    If Not (oBAFWindow Is oWindow) Then
                        bWindowIsExteriorDoororWindowWithFloorSill = False
                    End If
                    Exit For
                End If
            Next

            If bWindowIsExteriorDoororWindowWithFloorSill = True Then
                Dim bNosingFromLeftVertMull As Boolean = False
                ' An end counts as covered by a vertical mull when the outer unit has a real mull
                ' on that side with "Basic" interior casing, and some window beyond it starts at
                ' the same or a lower StartY. Covered ends are not pulled in below.
                If bAlignedFrame_WindowList(0).LeftMulls.Count > 0 Then
                    For Each LMull As WeltaRia.Mull In bAlignedFrame_WindowList(0).LeftMulls
                        If LMull.MullType <> MullTypes.None AndAlso dictMIJCI.ContainsKey(LMull) AndAlso dictMIJCI(LMull).ToString.StartsWith("Basic") Then
                            For Each LWindow As WeltaRia.AWindow In LMull.LeftWindows
                                If CommonConstants.SinglesAreEqual(LWindow.StartY, bAlignedFrame_WindowList(0).StartY) OrElse LWindow.StartY < bAlignedFrame_WindowList(0).StartY Then
                                    bNosingFromLeftVertMull = True
                                End If
                            Next
                        End If
                    Next
                End If

                Dim bNosingFromRightVertMull As Boolean = False
                If bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).RightMulls.Count > 0 Then
                    For Each RMull As WeltaRia.Mull In bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).RightMulls
                        If RMull.MullType <> MullTypes.None AndAlso dictMIJCI.ContainsKey(RMull) AndAlso dictMIJCI(RMull).ToString.StartsWith("Basic") Then
                            For Each RWindow As WeltaRia.AWindow In RMull.RightWindows
                                If CommonConstants.SinglesAreEqual(RWindow.StartY, bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).StartY) OrElse RWindow.StartY < bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).StartY Then
                                    bNosingFromRightVertMull = True
                                End If
                            Next
                        End If
                    Next
                End If

                Dim dStartOfBAFWindowList As Single = bAlignedFrame_WindowList(0).StartX
                Dim dEndOfBAFWindowList As Single = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX
                ' The typical extension jamb thickness is fetched at run time from another library
                ' class function and used as the pull-in for complementary units.
                Dim dBrickMouldFactor As Single = CSng(oWindow.LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "WoodAddExtensionJambParts_GetXJBInfo_TypicalThicknesss", New Object() {}))
                ' Walls thicker than 4 9/16 inch pull the nosing ends in. Complementary units move
                ' both ends by that typical thickness. Other units move each end not covered by a
                ' vertical mull by 7/8 inch. For example, X 0 to 72 on a 6 9/16 wall with no
                ' covering mulls gives 0.875 to 71.125.
                If dWallThickness > 4.5625 Then
                    If bIsComplementaryProducts = True Then
                        dStartOfBAFWindowList = dStartOfBAFWindowList + dBrickMouldFactor
                        dEndOfBAFWindowList = dEndOfBAFWindowList - dBrickMouldFactor
                    Else
                        If bNosingFromLeftVertMull = False Then
                            dStartOfBAFWindowList = dStartOfBAFWindowList + 0.875
                        End If
                        If bNosingFromRightVertMull = False Then
                            dEndOfBAFWindowList = dEndOfBAFWindowList - 0.875
                        End If
                    End If
                End If
                ' The cut is taken from the adjusted start and end points, so it includes any
                ' pull-in made above.
                dSillCutLength = dEndOfBAFWindowList - dStartOfBAFWindowList

                oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                If bAlignedFrame_WindowList.Count = 1 Then
                    'add to instruction list one item or unit
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                Else
                    'add to instruction list many items or units
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    ' Part For Units is built inline here from each aligned unit's visual
                    ' indicator, joined with ", ", instead of through the shared helper.
                    Dim sUnits As String = ""
                    For Each oBAFWindow As WeltaRia.AWindow In bAlignedFrame_WindowList
                        If sUnits <> "" Then
                            sUnits = sUnits & ", "
                        End If
                        sUnits = sUnits & oBAFWindow.VisualIndicator
                    Next
                    oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", sUnits))
                    If GetAlignedAtSillPartInfo_CheckIfWindowListContainsFieldMull(bAlignedFrame_WindowList) = True Then
                        oInstructionsTable.Add(New MultilevelBomInstruction("Loose Sill Parts", "Yes"))
                    End If
                End If
                ' The nosing color follows the same rule as the inswing interior nosing: stain or
                ' unfinished is kept, and anything else becomes "Double Coat Clear".
                sPart = "2714"
                Dim sFCInteriorSN As String = ""
                If sFinishColor_Int.Contains("Stain") Or sFinishColor_Int.Contains("Unfinished") Then
                    sFCInteriorSN = sFinishColor_Int
                Else
                    sFCInteriorSN = "Double Coat Clear"
                End If
                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, sFrameSpeciesFRMT, "", sOrientationString, False)

                oInstructionsTable.Add(New MultilevelBomInstruction("Species", sFrameSpeciesFRMT))
                oInstructionsTable.Add(New MultilevelBomInstruction("Color", sFCInteriorSN))

                CreatePartByLookup(oAssembly, "Wood Part", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)

            End If

            'weatherstrip color is set according to the sash color
            If bIsExteriorDoor = True AndAlso bIsAllStat = False Then
                ' A non-all-stat exterior door gets a sill weatherstrip whose part follows the
                ' weatherstrip color answer, with one part for "Black" and another for every other
                ' color. It is cut from this segment's own length, not the aligned span.
                sPartDescription = "Sill Weatherstrip"
                If sWeatherstripColor = "Black" Then
                    sPart = "B5339"
                Else
                    sPart = "B5089"
                End If
                ' Complementary units take 2 1/8 inch off the segment length and others take 1
                ' 27/32. A 36 inch segment gives 33.875 or 34.15625.
                If bIsComplementaryProducts = True Then
                    dSillCutLength = oSeg.CompLength - 2.125
                Else
                    dSillCutLength = oSeg.CompLength - 1.84375
                End If
                Dim sFC As String = sWeatherstripColor
                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, "", sFC, sOrientationString, False)
                oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                CreatePartByLookup(oAssembly, "Weatherstrip", sPart, sPart, sDescription, 1, sFC, sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
            End If


            ' Floor-sill windows get a geometry-based extension jamb whose part depends on the
            ' complementary flag and ADA compliance.
            If bIsWindowWithFloorSill = True Then

                sPartDescription = "Floor Sill Extension Jamb"
                If bIsComplementaryProducts = True Then
                    sPart = "4548"
                    If bADACompliant = True Then
                        sPart = "4549"
                    End If
                Else
                    sPart = "4504"
                    If bADACompliant = True Then
                        sPart = "4511"
                    End If
                End If

                dExtJambWidthRight = 0.578125
                ' The left value combines the negated floor sill offset, a 7/8 inch pull-in and
                ' the 37/64 inch right value. A returned offset of 1 gives -1 - 0.875 + 0.578125 =
                ' -1.296875. These values go to the geometry helper positionally, with -0.875 for
                ' the other two width arguments.
                dExtJambWidthLeft = dOffSetFloorSill - 0.875 + dExtJambWidthRight

                'update bom list
                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, sInteriorSpecies, "", sOrientationString, False)
                oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                oInstructionsTable.Add(New MultilevelBomInstruction("Species", sInteriorSpecies))
                oInstructionsTable.Add(New MultilevelBomInstruction("Color", sFinishColor_Int))

                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dExtJambWidthRight, 0, 0, 0, dExtJambWidthLeft, -0.875, 0, -0.875, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oPartSettings)
                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sPart, "Wood Part", sPartDescription, 0, oPartSettings, oWindow, oAssembly, oSegs, oSeg, oInstructionsTable)
            End If

        ElseIf sSill = "ADA-compliant w/ Thermal Break" Or sSill = "ADA-compliant w/o Thermal Break" Then
            ' Branch for the two ADA-compliant sills, which builds a handicap sill cut to the
            ' aligned span plus mull extensions, and a threshold bumper for the variant without a
            ' thermal break.
            sPartDescription = "Handicap Sill"
            GetAlignedAtSillPartInfo(oWindow, sPartDescription, bAlignedFrame_WindowList, bAlignedFrame_eMullLeft, bAlignedFrame_eMullRight, bMull1IsSubWindow, bMull2IsSubWindow)

            If bAlignedFrame_WindowList.Count > 0 AndAlso oWindow Is bAlignedFrame_WindowList(0) Then
                ' Inswing with thermal break picks by build-up class, with single L and mulled
                ' sharing one part. Outswing picks by thermal break. Inswing without a thermal
                ' break matches no rule, so the placeholder part number is kept.
                sPart = "9999"
                If sOperation = "Inswing" Then
                    If sSill = "ADA-compliant w/ Thermal Break" Then
                        If bInswing_NeedDoubleL_Northern = True Then
                            sPart = "B1105"
                        ElseIf bInswing_NeedSingleL_Northern Or bInswing_NeedMulledSill_1Piece_Northern Then
                            sPart = "B1106"
                        End If
                    End If
                ElseIf sOperation = "Outswing" Then
                    If sSill = "ADA-compliant w/ Thermal Break" Then
                        sPart = "B1044"
                    ElseIf sSill = "ADA-compliant w/o Thermal Break" Then
                        sPart = "B1046"
                    End If
                End If
                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, "", sSillColor_Color, sOrientationString, False)

                If bAlignedFrame_WindowList.Count = 1 Then
                    'add to instruction list one item or unit
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                Else
                    'add to instruction list many items or units
                    oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(bAlignedFrame_WindowList)))
                End If

                oInstructionsTable.Add(New MultilevelBomInstruction("Color", sSillColor_Color))
                oInstructionsTable.Add(New MultilevelBomInstruction("Finish Type", sSillColor_FinishType))

                ' An end extends only when its aligned mull is flagged as a sub-window mull. A
                ' Subwindow-type mull wider than 1/2 inch adds (width - 1/4) / 2, and a narrower
                ' one adds nothing. Any other mull type adds half its width. A 1.5 inch sub-window
                ' mull adds 0.625.
                dLargerExtensionLOS = 0
                dLargerExtensionROS = 0
                If Not bAlignedFrame_eMullLeft Is Nothing Then
                    If bMull1IsSubWindow = True Then
                        If bAlignedFrame_eMullLeft.MullType = MullTypes.Subwindow Then
                            If bAlignedFrame_eMullLeft.Width > 0.5 Then
                                dLargerExtensionLOS = ((bAlignedFrame_eMullLeft.Width - 0.25) / 2)
                            End If
                        Else
                            dLargerExtensionLOS = bAlignedFrame_eMullLeft.Width / 2
                        End If
                    End If
                End If

                If Not bAlignedFrame_eMullRight Is Nothing Then
                    If bMull2IsSubWindow = True Then
                        If bAlignedFrame_eMullRight.MullType = MullTypes.Subwindow Then
                            If bAlignedFrame_eMullRight.Width > 0.5 Then
                                dLargerExtensionROS = ((bAlignedFrame_eMullRight.Width - 0.25) / 2)
                            End If
                        Else
                            dLargerExtensionROS = bAlignedFrame_eMullRight.Width / 2
                        End If
                    End If
                End If

                If dLargerExtensionLOS > 0 Then
                    oInstructionsTable.Add(New MultilevelBomInstruction("Extended Sill (LOSV)", CStr(dLargerExtensionLOS)))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Extended Sill (LOSV) (Fractional Inches)", CommonConstants.Num2Frac(MathHelpers.Round(CDbl(dLargerExtensionLOS), 0.015625, GeneralMath.RoundDirection.ToNearest)) & """"))
                End If

                If dLargerExtensionROS > 0 Then
                    oInstructionsTable.Add(New MultilevelBomInstruction("Extended Sill (ROSV)", CStr(dLargerExtensionROS)))
                    oInstructionsTable.Add(New MultilevelBomInstruction("Extended Sill (ROSV) (Fractional Inches)", CommonConstants.Num2Frac(MathHelpers.Round(CDbl(dLargerExtensionROS), 0.015625, GeneralMath.RoundDirection.ToNearest)) & """"))
                End If

                ' The cut length is the aligned span plus both extensions, and the extensions are
                ' also recorded separately in decimal and 1/64 inch fractional form.
                dSillCutLength = bAlignedFrame_WindowList(bAlignedFrame_WindowList.Count - 1).EndX - bAlignedFrame_WindowList(0).StartX + dLargerExtensionLOS + dLargerExtensionROS

                oInstructionsTable.Add(New MultilevelBomInstruction("Cut Length", CStr(dSillCutLength)))
                CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPart, sPart, sDescription, 1, "", sPartDescription, sProductSequenceCode, oInstructionsTable, Nothing)
            End If

            ' The threshold bumper is made for an outswing sill without a thermal break. It is
            ' created per unit through the geometry helper rather than once per aligned run, and
            ' is always flagged as a loose sill part.
            If sSill = "ADA-compliant w/o Thermal Break" And sOperation = "Outswing" Then
                sPartDescription = "Threshold Bumper"
                sPart = "B1047"

                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, "", sSillColor_Color, sOrientationString, False)

                'add to instruction list many items or units
                oInstructionsTable.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                oInstructionsTable.Add(New MultilevelBomInstruction("Color", sSillColor_Color))
                oInstructionsTable.Add(New MultilevelBomInstruction("Finish Type", sSillColor_FinishType))
                oInstructionsTable.Add(New MultilevelBomInstruction("Loose Sill Parts", "Yes"))

                ' The fixed offsets passed here (1/4 in, -1/4 in and two -1 3/8 in values) with
                ' the "SL" code are interpreted by the shared geometry helper against this
                ' segment.
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.25, 0, 0, 0, -0.25, -1.375, 0, -1.375, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oPartSettings)
                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sPart, "Aluminum Extrusion", sPartDescription, 0, oPartSettings, oWindow, oAssembly, oSegs, oSeg, oInstructionsTable)
            End If
        End If
    End Sub

#End Region
#End Region

End Class
