' Adds the frame parts of a VistaLuxe door or sidelite unit to a multilevel bill of materials,
' working through each frame segment in turn. It first reads species, color and finish values from
' the assembly instructions and unit or wrapping question answers, then works out the jamb-depth
' band, the sill and head buildups and the 45 bevel. For exterior doors it writes Finished Core
' values to the Unit BOM. Each segment then gets its sub frame, nosing, seals, fillers and stops,
' except exterior door sills, which get foam pads and CreateBOMParts_VistaLuxe_Sill. One
' instruction list and one oComp settings object are reused by every part call, and the parts are
' re-sorted at the end.
Imports WeltaRia.VSAPKLibrary


Imports WeltaRia.VSAAddInFramework
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region " VistaLuxeExteriorDoor Frame "
  ''' <summary>
  ''' oSegs holds the frame segments this routine loops over. The parameter is overwritten with the
  ''' rotated array before the loop, and that rotated array is what each part creation call
  ''' receives. oAssembly receives every part, and oWindow supplies the questions, height and
  ''' multi-panel sub units.
  ''' </summary>
  Private Sub CreateBOMParts_VistaLuxeExteriorDoor_Frame(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oSegs() As CompSegment)

    Dim bIsAllStatWindow As Boolean
    Dim bIsExteriorDoor As Boolean
    Dim bJambDepthSmall As Boolean
    Dim bJambDepthMedium As Boolean
    Dim bJambDepthLarge As Boolean
    Dim bIsSwingingDoorTransom As Boolean
    Dim bIsVistaLuxe2Core As Boolean
    Dim bIsVistaLuxe2_0 As Boolean
    Dim oInteriorMullCasingInfo As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo)
    Dim oWindows As WindowList
    Dim oComp As CompSettings
    ' There is only this one instruction list. Before each part creation call below, the code adds
    ' that part's entries (Color, Cut Length, Species and so on) to it and then passes the same
    ' list to CreatePartGeoBOM_CreatePart or CreatePartByLookup.
    Dim sInstructions As New CommonLibrary.MultilevelBomInstructionList
    Dim oExteriorColorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo
    Dim oInteriorColorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo
    Dim oSubMullGroup As MullHelpers.SubMullGroup
    ' Cut lengths in this routine are mostly oSeg.CompLength or a panel width or height plus or
    ' minus a fixed allowance. The result is passed as text through CStr in a "Cut Length"
    ' instruction.
    Dim dCutLength As Single
    Dim dCutLength_Sill As Single
    Dim dInteriorStopSillPlacement As Single
    Dim dFrameJambDepth As Single
    Dim dSillToJambDepth As Single
    Dim dInteriorStopHeadAdded As Single
    Dim dInteriorStopJambPlacement As Single
    Dim dSillBuildup As Single
    Dim dHeadBuildup As Single
    Dim dBevel45Core As Single
    Dim dInteriorStopSillAdded As Single
    Dim dBevelAdded As Single
    Dim sColorAbbreviation_Exterior As String
    Dim sMilenixColorCode_Exterior As String
    Dim sColor_QA_Exterior As String
    Dim sSillType As String
    Dim sDoorSillColor As String
    Dim sDoorSillColor_Color As String
    Dim sDoorSillColor_FinishType As String
    Dim sColor_Exterior As String
    Dim sSpecies_Exterior As String
    Dim sFinishType As String
    Dim sFlushInteriorLook As String
    Dim sSpecies As String
    Dim sFrameStyle As String
    Dim sFrameThickness As String
    Dim sHinging As String
    Dim sColor_Interior As String
    Dim sSpecies_Interior As String
    Dim sJambDepth As String
    Dim sOperation As String
    Dim sPartDescriptionName As String
    Dim sSill_PartDescriptionName As String
    Dim sComponent_Suffix As String
    Dim sCompPartDescription As String
    Dim sSill_CompPartDescription As String
    ' Computed once and passed to every CreatePartByLookup call, so all looked-up parts of this
    ' frame share the same product sequence code.
    Dim sProductSequenceCode As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)
    Dim sPartMaterial As String
    Dim sSill_PartMaterial As String
    Dim sSidelite As String
    Dim sWeatherstripColor As String
    Dim oUnitBom As CommonLibrary.MultilevelBom
    Dim dFinishedCoreHeight As Single
    Dim dInteriorExtensionSill As Single
    Dim dInteriorExtensionJamb As Single
    Dim sComponentOrientation As String
    Dim dFrameAdd As Single
    Dim sPartBevel As String
    Dim dAdd As Single
    Dim dPanelWidth1 As Single
    Dim dPanelWidth2 As Single
    Dim dPartWidth As Single

    ' This call comes first because the next five lines read Frame Species, Interior Species,
    ' Exterior Species, Exterior Color and Finish Type from oAssembly.Instructions.
    AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)
    sSpecies = GetInstructionValues(oAssembly.Instructions("Frame Species"))
    sSpecies_Interior = GetInstructionValues(oAssembly.Instructions("Interior Species"))
    sSpecies_Exterior = GetInstructionValues(oAssembly.Instructions("Exterior Species"))
    sColor_Exterior = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
    sFinishType = GetInstructionValues(oAssembly.Instructions("Finish Type"))
    ' Both color lookups use the "Frame" component. The exterior result supplies the color code,
    ' abbreviation and QA values added to every aluminum exterior part. The interior result
    ' supplies the Color instruction for the wood stops and extension jambs.
    oExteriorColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
    oInteriorColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
    sMilenixColorCode_Exterior = oExteriorColorInfo.ColorCode
    sColorAbbreviation_Exterior = oExteriorColorInfo.ColorAbbreviation
    sColor_QA_Exterior = oExteriorColorInfo.Color_QA
    sColor_Interior = oInteriorColorInfo.ColorFinish

    sFrameStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Style", True, "")
    sHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
    sOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")
    ' Sill type, sill color, jamb depth and flush interior look are read from
    ' oWindow.ParentWrapping under "Casing-Jambs-Trim", not from the unit itself. Every
    ' empty-string default ends up in the "else" paths of the comparisons below.
    sSillType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
    sDoorSillColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill Color", True, "")
    sDoorSillColor_Color = GetDoorSillColor_Color(sDoorSillColor)
    sDoorSillColor_FinishType = GetDoorSillColor_FinishType(sDoorSillColor)
    sSidelite = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation", True, "")
    sFrameThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True, "")
    sWeatherstripColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Weatherstrip Color", True, "")
    sJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
    ' dFrameJambDepth is the numeric jamb depth. dSillToJambDepth starts as a copy and is the
    ' value actually used to pick the jamb-depth band and the extension jamb width.
    dFrameJambDepth = CommonConstants.Frac2Num(sJambDepth)
    dSillToJambDepth = dFrameJambDepth

    ' An inswing unit whose sidelite is "Fixed - Direct Set" is treated as Outswing from here on.
    ' Every later Operation test therefore sends it down the outswing paths, and it skips the
    ' inswing jamb-depth banding.
    If sOperation = "Inswing" And sSidelite = "Fixed - Direct Set" Then
      sOperation = "Outswing"
    End If

    sFlushInteriorLook = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Flush Interior Look", True, "")
    ' A flush interior look takes 0.3125 off the depth used for banding. For example, 6.0 becomes
    ' 5.6875, which with a 2 1/8" frame moves the unit from the medium band to the small band.
    If sFlushInteriorLook = "Yes" Then
      dSillToJambDepth = dSillToJambDepth - 0.3125
    End If

    bIsVistaLuxe2Core = IsVistaLuxe2Core(oWindow)
    ' bIsVistaLuxe2_0 takes an extra 3/16 off the inswing aluminum sill and head buildups, the
    ' stop seal jamb cut, and both stop jamb offsets. It also adds 3/16 to the extension jamb
    ' bevel.
    bIsVistaLuxe2_0 = CSSharedFunctions.CC_IsVistaLuxe2_0InswingSill(oWindow)

    oSubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
    ' The dictionary starts empty, so it stays an empty, non-null map when the window has no sub
    ' mull group.
    oInteriorMullCasingInfo = New Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo)
    If oSubMullGroup IsNot Nothing Then
      oInteriorMullCasingInfo = CSSharedFunctions.GetInteriorMullCasingInfo(oSubMullGroup)
    End If

    ' All three flags stay False for outswing units. Every branch keyed on them then falls through
    ' and leaves its earlier or default value.
    bJambDepthSmall = False
    bJambDepthMedium = False
    bJambDepthLarge = False
    ' Exactly one band flag is set for inswing units, because each Select Case ends in Case Else.
    ' With a 2 1/8" frame the limits are 5 15/16 and 6 15/16; otherwise they are 5 9/16 and 6
    ' 9/16. For example, 6.0 with a 2 1/8" frame is not below 5.9375 but is below 6.9375, so it is
    ' medium.
    If sOperation = "Inswing" Then
      If sFrameThickness = "2 1/8""" Then
        Select Case dSillToJambDepth
          Case Is < 5 + 15 / 16 : bJambDepthSmall = True
          Case Is < 6 + 15 / 16 : bJambDepthMedium = True
          Case Else : bJambDepthLarge = True
        End Select
      Else
        Select Case dSillToJambDepth
          Case Is < 5 + 9 / 16 : bJambDepthSmall = True
          Case Is < 6 + 9 / 16 : bJambDepthMedium = True
          Case Else : bJambDepthLarge = True
        End Select
      End If
    End If

    bIsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oWindow)
    bIsSwingingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow)
    bIsAllStatWindow = CSSharedFunctions.CC_IsAllStat(oWindow)

    'Set the dimensions for the bevel angles.
    '45 Bevel adjustment
    dBevel45Core = 0
    ' The 5 is only set for exterior doors whose sill type starts with "Aluminum". It is written
    ' to the Unit BOM as Finished Core Bevel and becomes the side-specific bevel extension in the
    ' segment loop.
    If bIsExteriorDoor And sSillType.StartsWith("Aluminum") Then
      dBevel45Core = 5
    End If

    ' Both buildups stay 0 unless this is an exterior door with one of the listed sill types. A
    ' sill type matching no Case, such as "No Sill", keeps them at 0.
    dSillBuildup = 0
    dHeadBuildup = 0
    If bIsExteriorDoor Then
      Select Case sSillType
        Case "ADA-compliant w/ Thermal Break"
          dSillBuildup = -0.5
          dHeadBuildup = dSillBuildup
        Case "ADA-compliant w/o Thermal Break"
          dSillBuildup = -0.25
          dHeadBuildup = dSillBuildup
        ' Example: an inswing medium-band aluminum sill on VistaLuxe 2.0 gives -0.40625 - 0.1875 =
        ' -0.59375. Outswing always gives -0.53125, whatever the band.
        Case "Aluminum"
          If sOperation = "Inswing" Then
            If bJambDepthSmall Then
              dSillBuildup = -0.484375
            ElseIf bJambDepthMedium Then
              dSillBuildup = -0.40625
            ElseIf bJambDepthLarge Then
              dSillBuildup = -0.3125
            End If
            If bIsVistaLuxe2_0 Then
              dSillBuildup = dSillBuildup - 3 / 16
            End If
          Else
            dSillBuildup = -0.53125
          End If

          ' The head buildup differs from the sill buildup for Accent Plus and Accent 2.0 frame
          ' styles, which get the slightly smaller inswing values and -0.5 for outswing. If
          ' Operation is neither Inswing nor Outswing, dHeadBuildup stays 0 in both branches.
          If Not (sFrameStyle = "Accent Plus" Or sFrameStyle = "Accent 2.0") Then
            If sOperation = "Inswing" Then
              If bJambDepthSmall Then
                dHeadBuildup = -0.484375
              ElseIf bJambDepthMedium Then
                dHeadBuildup = -0.390625
              ElseIf bJambDepthLarge Then
                dHeadBuildup = -0.3125
              End If
              If bIsVistaLuxe2_0 Then
                dHeadBuildup = dHeadBuildup - 3 / 16
              End If
            ElseIf sOperation = "Outswing" Then
              dHeadBuildup = -0.53125
            End If
          ElseIf sOperation = "Inswing" Then
            If bJambDepthSmall Then
              dHeadBuildup = -0.453125
            ElseIf bJambDepthMedium Then
              dHeadBuildup = -0.359375
            ElseIf bJambDepthLarge Then
              dHeadBuildup = -0.28125
            End If
            If bIsVistaLuxe2_0 Then
              dHeadBuildup = dHeadBuildup - 3 / 16
            End If
          ElseIf sOperation = "Outswing" Then
            dHeadBuildup = -0.5
          End If
      End Select

      ' Only exterior doors reach this block, and only when the window has a Unit BOM. Finished
      ' Core Height is the window height plus the (negative) sill buildup. For example, a height
      ' of 80 with a -0.53125 outswing aluminum buildup gives 79.46875.
      oUnitBom = oWindow.MultiLevelBOM("Unit")
      If oUnitBom IsNot Nothing Then
        dFinishedCoreHeight = oWindow.Height + dSillBuildup
        AddNewAssembyInstruction(oUnitBom, "Finished Core Height", CStr(dFinishedCoreHeight))
        AddNewAssembyInstruction(oUnitBom, "Finished Core Bevel", CStr(dBevel45Core))
      End If
    End If

    ' These working values are cleared once before the loop and then overwritten per part. Values
    ' not reset inside a branch carry over from the previous part or segment.
    sComponent_Suffix = ""
    sPartMaterial = ""
    sSill_PartMaterial = ""
    sCompPartDescription = ""
    sSill_CompPartDescription = ""
    dCutLength = 0
    dCutLength_Sill = 0
    sPartDescriptionName = ""
    sSill_PartDescriptionName = ""
    oComp = Nothing
    dBevelAdded = 0
    dInteriorStopSillAdded = 0
    dInteriorStopHeadAdded = 0
    dInteriorStopSillPlacement = 0
    dInteriorStopJambPlacement = 0

    ' The count of multi-panel sub units (0, 1 or 2 in the tests below) decides the panel-width
    ' and Arloc weatherstrip branches. oWindows(0) and oWindows(1) are indexed only after the
    ' count has been checked.
    oWindows = oWindow.SubUnits.GetByType(SubUnitTypes.OP_SUBUNIT_MULTI_PANEL)

    oSegs = CSSharedFunctions.RotateCompSegments(oSegs)

    For Each oSeg As CompSegment In oSegs
      ' The orientation name is compared as text: "LeftSide", "RightSide", "Head" and "Sill". Any
      ' other value falls into the jamb or else branches where those exist.
      sComponentOrientation = oSeg.Orientation.ToString

      dInteriorExtensionSill = 0
      dInteriorExtensionJamb = 0

      ' The 45 bevel goes to the sill extension on the left side and to the jamb extension on the
      ' right side. Head and sill segments get none. Both values feed every
      ' AddBevelAndEdgeAngleInstructions call for the segment.
      If sComponentOrientation = "LeftSide" Then
        dInteriorExtensionSill = dBevel45Core
        dInteriorExtensionJamb = 0
      ElseIf sComponentOrientation = "RightSide" Then
        dInteriorExtensionSill = 0
        dInteriorExtensionJamb = dBevel45Core
      Else
        dInteriorExtensionSill = 0
        dInteriorExtensionJamb = 0
      End If

      'Sub Frames
      sCompPartDescription = "Sub Frame"
      sPartDescriptionName = CSSharedFunctions.BOM_CreatePartDescription(sCompPartDescription, "", "", sComponentOrientation, False)
      ' On VistaLuxe 2.0 an exterior door sill gets no sub frame here. That segment is handled by
      ' the final Else branch through CreateBOMParts_VistaLuxe_Sill.
      If bIsVistaLuxe2Core Then 'VistaLuxe 2.0
        If Not (bIsExteriorDoor And sComponentOrientation = "Sill") Then
          dFrameAdd = GetVistaLuxeSuperSawFrameAdd(oWindow, oSeg)
          sPartMaterial = "B5336"
          dInteriorStopSillAdded = 0
          dBevelAdded = 0.875
          sPartBevel = ""
          ' For exterior doors the sill-end offset becomes the sill buildup and the bevel addition
          ' drops to 0. When the head buildup is less negative than the sill buildup, the
          ' difference is added to the frame add. For example, an inswing medium non-Accent door
          ' gives -0.390625 - (-0.40625) = 0.015625 extra, while equal buildups add nothing.
          If bIsExteriorDoor Then
            sPartBevel = "SL"
            dInteriorStopSillAdded = dSillBuildup
            dBevelAdded = 0
            sInstructions.AddRange(AddBevelAndEdgeAngleInstructions(dInteriorExtensionSill, dInteriorExtensionJamb))
            dAdd = dHeadBuildup - dSillBuildup
            If dAdd > 0 Then dFrameAdd = dFrameAdd + dAdd
          End If
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", CStr(dFrameAdd)))
          ' The values set here are written into oComp, which is then handed to CreatePart for the
          ' sub frame. Each later part calls GetCompSettings again with its own values before
          ' using oComp.
          CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dBevelAdded, 0.875, 0.875, 0.875, dInteriorStopSillAdded, 0, 0, 0, "", "", "", "", "", "", "", "", sPartBevel, sPartBevel, sPartBevel, sPartBevel, "", sPartBevel, oComp)
          CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDescriptionName, sPartMaterial, "Vinyl Extrusion", sCompPartDescription, 0, oComp, oWindow, oAssembly, oSegs, oSeg, sInstructions)
        End If
      Else 'VistaLuxe 1.0
        sPartMaterial = "B5334"
        ' The VistaLuxe 1.0 path takes its four stop offsets from GetVistaLuxeCorePartOffsets_Old.
        ' It passes them to GetCompSettings with a fixed 7/8 in the first position and no bevel
        ' codes.
        GetVistaLuxeCorePartOffsets_Old(oWindow, dInteriorStopSillAdded, dInteriorStopHeadAdded, dInteriorStopSillPlacement, dInteriorStopJambPlacement)
        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(7 / 8, 0.875, 0.875, 0.875, dInteriorStopSillAdded, dInteriorStopHeadAdded, dInteriorStopSillPlacement, dInteriorStopJambPlacement, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oComp)
        CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDescriptionName, sPartMaterial, "Vinyl Extrusion", sCompPartDescription, 0, oComp, oWindow, oAssembly, oSegs, oSeg, sInstructions)
      End If

      ' The pine filler block is only added to outswing exterior doors, and only on the hinge
      ' side: LeftSide when hinging is L or LR, RightSide when it is R or LR. Its cut is the
      ' segment length less 4, so a segment of 80 gives 76.
      If (bIsExteriorDoor And sOperation = "Outswing") Then
        'Add hinge attachment filler
        sCompPartDescription = "Hinge Attachment Support Filler Block"
        If bIsVistaLuxe2Core Then 'VistaLuxe 2.0
          sPartMaterial = "9849"
        Else 'VistaLuxe 1.0
          sPartMaterial = "9846"
        End If
        sPartDescriptionName = CSSharedFunctions.BOM_CreatePartDescription(sCompPartDescription, "", "", sComponentOrientation, False)
        If (sComponentOrientation = "LeftSide" AndAlso (sHinging = "LR" Or sHinging = "L")) Then
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Species", "Pine"))
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(oSeg.CompLength - 4.0)))
          CreatePartByLookup(oAssembly, "Wood Part", sPartMaterial, sPartMaterial, sPartDescriptionName, 1, "", sCompPartDescription, sProductSequenceCode, sInstructions, Nothing)
        ElseIf (sComponentOrientation = "RightSide" AndAlso (sHinging = "LR" Or sHinging = "R")) Then
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Species", "Pine"))
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(oSeg.CompLength - 4.0)))
          CreatePartByLookup(oAssembly, "Wood Part", sPartMaterial, sPartMaterial, sPartDescriptionName, 1, "", sCompPartDescription, sProductSequenceCode, sInstructions, Nothing)
        End If
      End If

      ' Everything from here to the interior stop holder applies to every segment except an
      ' exterior door sill.
      If Not (bIsExteriorDoor And sComponentOrientation = "Sill") Then
        'Exterior Nosing
        sCompPartDescription = "Exterior Nosing"
        sPartMaterial = "BU653"
        ' Accent Plus and Accent 2.0 frame styles switch the nosing to a different extrusion.
        ' Every other style keeps the first material.
        If sFrameStyle = "Accent Plus" Or sFrameStyle = "Accent 2.0" Then
          sPartMaterial = "BU662"
        End If
        sPartDescriptionName = CSSharedFunctions.BOM_CreatePartDescription(sCompPartDescription, "", sColor_Exterior, sComponentOrientation, False)
        sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sColor_Exterior))
        sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", sFinishType))
        sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", sMilenixColorCode_Exterior))
        sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation_Exterior))
        sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", sColor_QA_Exterior))
        If bIsVistaLuxe2Core Then
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", CStr(GetVistaLuxeSuperSawFrameAdd(oWindow, oSeg))))
        End If
        sInstructions.AddRange(AddBevelAndEdgeAngleInstructions(dInteriorExtensionSill, dInteriorExtensionJamb))
        ' Exterior doors give the nosing no fixed offset at the sill-end position, use the head
        ' buildup as the fifth value, and mark it "SL". Other units get 0.875 on all four
        ' positions with no offsets.
        If bIsExteriorDoor Then
          CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0.875, 0.875, 0.875, dHeadBuildup, 0, 0, 0, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oComp)
        Else
          CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.875, 0.875, 0.875, 0.875, 0, 0, 0, 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oComp)
        End If
        CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDescriptionName, sPartMaterial, "Aluminum Extrusion", sCompPartDescription, 0, oComp, oWindow, oAssembly, oSegs, oSeg, sInstructions)

        'Stat panels
        If bIsAllStatWindow And Not sSidelite = "Fixed - Direct Set" Then
          dPanelWidth1 = 0
          ' Panel widths stay 0 when there are no panels, or when there is no second panel. Any
          ' width-based cut below then works from 0.
          If oWindows.Count > 0 Then
            dPanelWidth1 = GetVistaLuxeNominalPanelWidthFromSlab(oWindows(0))
          End If

          dPanelWidth2 = 0
          If oWindows.Count = 2 Then
            dPanelWidth2 = GetVistaLuxeNominalPanelWidthFromSlab(oWindows(1))
          End If

          'Create stat panel parts
          'Stationary Panel Filler
          sCompPartDescription = "Stationary Panel Filler"
          ' The filler extrusion depends on frame thickness: "1 3/4"" gets one material, and any
          ' other thickness gets the other.
          If sFrameThickness = "1 3/4""" Then
            sPartMaterial = "B5610"
          Else
            sPartMaterial = "B5615"
          End If
          dCutLength = 0

          'Stationary Panel Filler Cover
          sSill_CompPartDescription = "Stationary Panel Filler Cover"
          sSill_PartMaterial = "B5013"
          dCutLength_Sill = 0

          ' If no branch below matches, both cut lengths stay 0 and the two parts are still added
          ' with a zero Cut Length. Example for a head or sill segment: an inswing panel width of
          ' 36 gives a filler of 36.03125 and a cover of 35.15625.
          If sComponentOrientation = "Head" Or sComponentOrientation = "Sill" Then
            If bIsSwingingDoorTransom Then
              dCutLength = oSeg.CompLength - 1.96875
              dCutLength_Sill = oSeg.CompLength - 2.84375
            ElseIf (sOperation = "Inswing" And oWindows.Count > 0) Or (sOperation = "Outswing" And oWindows.Count = 1) Then
              dCutLength = dPanelWidth1 + 0.03125
              dCutLength_Sill = dPanelWidth1 - 0.84375
            ElseIf sOperation = "Outswing" And oWindows.Count = 2 Then
              dCutLength = dPanelWidth1 - 0.03125
              dCutLength_Sill = dPanelWidth1 - 0.84375
            End If
          ElseIf sComponentOrientation = "LeftSide" Or sComponentOrientation = "RightSide" Then
            ' Without a transom, jamb cuts come from the first panel's height, adjusted by sill
            ' type and operation. For example, a height of 80 with an inswing aluminum sill gives
            ' 80.28125 for the filler and 79.84375 for the cover.
            If bIsSwingingDoorTransom Then
              dCutLength = oSeg.CompLength - 1.75
              If sOperation = "Inswing" Then
                dCutLength_Sill = oSeg.CompLength - 3.03125
              ElseIf sOperation = "Outswing" Then
                dCutLength_Sill = oSeg.CompLength - 2.75
              End If
            ElseIf oWindows.Count > 0 Then
              If sSillType = "ADA-compliant w/ Thermal Break" Or sSillType = "ADA-compliant w/o Thermal Break" _
              Or sSillType = "No Sill" Then
                dCutLength = oWindows(0).Height + 0.65625
                dCutLength_Sill = oWindows(0).Height + 0.15625
              ElseIf sSillType.StartsWith("Aluminum") Then
                If sOperation = "Inswing" Then
                  dCutLength = oWindows(0).Height + 0.28125
                  dCutLength_Sill = oWindows(0).Height - 0.15625
                ElseIf sOperation = "Outswing" Then
                  dCutLength = oWindows(0).Height + 0.125
                  dCutLength_Sill = oWindows(0).Height - 0.625
                End If
              End If
            End If
          End If
          ' The filler is looked up as a vinyl component with no color, while its cover is a
          ' weatherstrip part colored with the weatherstrip color.
          sPartDescriptionName = CSSharedFunctions.BOM_CreatePartDescription(sCompPartDescription, "", "", sComponentOrientation, False)

          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
          CreatePartByLookup(oAssembly, "Vinyl Component", sPartMaterial, sPartMaterial, sPartDescriptionName, 1, "", sCompPartDescription, sProductSequenceCode, sInstructions, Nothing)

          'Stationary Panel Filler Cover
          sSill_PartDescriptionName = CSSharedFunctions.BOM_CreatePartDescription(sSill_CompPartDescription, "", sWeatherstripColor, sComponentOrientation, False)
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength_Sill)))
          CreatePartByLookup(oAssembly, "Weatherstrip", sSill_PartMaterial, sSill_PartMaterial, sSill_PartDescriptionName, 1, sWeatherstripColor, sSill_CompPartDescription, sProductSequenceCode, sInstructions, Nothing)

          ' A second filler and cover pair for the second panel is only added on the head segment
          ' of a two-panel unit. Example: a second panel width of 30 inswing gives 29.953125 and
          ' 29.0625.
          If oWindows.Count = 2 And sComponentOrientation = "Head" Then
            sCompPartDescription = "Stationary Panel Filler"
            If sFrameThickness = "1 3/4""" Then
              sPartMaterial = "B5610"
            Else
              sPartMaterial = "B5615"
            End If
            dCutLength = 0

            'Stationary Panel Filler Cover
            sSill_CompPartDescription = "Stationary Panel Filler Cover"
            sSill_PartMaterial = "B5013"
            dCutLength_Sill = 0
            If sOperation = "Inswing" Then
              dCutLength = dPanelWidth2 - 0.046875
              dCutLength_Sill = dPanelWidth2 - 0.9375
            ElseIf sOperation = "Outswing" Then
              dCutLength = dPanelWidth2 - 0.03125
              dCutLength_Sill = dPanelWidth2 - 0.84375
            End If
            sPartDescriptionName = CSSharedFunctions.BOM_CreatePartDescription(sCompPartDescription, "", "", sComponentOrientation, False)

            sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            CreatePartByLookup(oAssembly, "Vinyl Component", sPartMaterial, sPartMaterial, sPartDescriptionName, 1, "", sCompPartDescription, sProductSequenceCode, sInstructions, Nothing)

            'Stationary Panel Filler Cover
            sSill_PartDescriptionName = CSSharedFunctions.BOM_CreatePartDescription(sSill_CompPartDescription, "", sWeatherstripColor, sComponentOrientation, False)
            sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength_Sill)))
            CreatePartByLookup(oAssembly, "Weatherstrip", sSill_PartMaterial, sSill_PartMaterial, sSill_PartDescriptionName, 1, sWeatherstripColor, sSill_CompPartDescription, sProductSequenceCode, sInstructions, Nothing)
          End If

        ElseIf bIsAllStatWindow = False Then
          ' For head and sill, an inswing two-panel unit splits the run into two equal pieces. A
          ' length of 72 gives (72 - 4.25) / 2 = 33.875 for each. Any other case is a single piece
          ' of length less 1.75.
          sCompPartDescription = "Arloc Weatherstrip"
          sPartMaterial = "B5603"
          dCutLength = 0
          dCutLength_Sill = 0
          If sComponentOrientation = "Head" Or sComponentOrientation = "Sill" Then
            If sOperation = "Inswing" And oWindows.Count = 2 Then
              dCutLength = (oSeg.CompLength - 4.25) / 2
              dCutLength_Sill = dCutLength
            Else
              dCutLength = oSeg.CompLength - 1.75
            End If
          ElseIf (sComponentOrientation = "LeftSide" Or sComponentOrientation = "RightSide") AndAlso oWindows.Count > 0 Then
            ' Jamb weatherstrip length is the first panel height plus an allowance set by sill
            ' type and operation. For example, 80 with an outswing aluminum sill gives 80.515625.
            ' Sill types not listed leave the cut at 0.
            If sSillType = "ADA-compliant w/ Thermal Break" Or sSillType = "ADA-compliant w/o Thermal Break" Or sSillType = "No Sill" Then
              If sOperation = "Inswing" Then
                dCutLength = oWindows(0).Height + 0.59375
              ElseIf sOperation = "Outswing" Then
                dCutLength = oWindows(0).Height + 0.609375
              End If
            ElseIf sSillType.StartsWith("Aluminum") Then
              If sOperation = "Inswing" Then
                dCutLength = oWindows(0).Height + 0.234375
              ElseIf sOperation = "Outswing" Then
                dCutLength = oWindows(0).Height + 0.515625
              End If
            End If
          End If

          sPartDescriptionName = CSSharedFunctions.BOM_CreatePartDescription(sCompPartDescription, "", sWeatherstripColor, sComponentOrientation, False)
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
          CreatePartByLookup(oAssembly, "Weatherstrip", sPartMaterial, sPartMaterial, sPartDescriptionName, 1, sWeatherstripColor, sCompPartDescription, sProductSequenceCode, sInstructions, Nothing)
          ' dCutLength_Sill is only nonzero in the inswing two-panel head or sill case, where it
          ' equals dCutLength. This adds the second of the two equal weatherstrip pieces.
          If dCutLength_Sill > 0 Then
            sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
            CreatePartByLookup(oAssembly, "Weatherstrip", sPartMaterial, sPartMaterial, sPartDescriptionName, 1, sWeatherstripColor, sCompPartDescription, sProductSequenceCode, sInstructions, Nothing)
          End If

          'Add end plug & pile seal
          If bIsExteriorDoor And sOperation = "Inswing" And (sComponentOrientation = "LeftSide" Or sComponentOrientation = "RightSide") Then
            ' Each inswing exterior door jamb gets one end plug and one astragal pile seal, so a
            ' unit with both side segments gets two of each.
            CreatePartByLookup(oAssembly, "Foam", "B5618", "5156100", "Weatherstrip End Plug", 1, "", "Weatherstrip End Plug", sProductSequenceCode, Nothing, Nothing)
            CreatePartByLookup(oAssembly, "Foam", "BFMDR", "5157220", "Frame Astragal Pile Seal", 1, "", "Frame Astragal Pile Seal", sProductSequenceCode, Nothing, Nothing)
          End If
        End If


        'Exterior Stop Sweep Seal
        sCompPartDescription = "Frame Stop Seal"
        sPartMaterial = "B5617"
        dCutLength = 0

        ' Head and sill stop seals are the segment length less 3 for inswing and less 2 for
        ' outswing. Jamb deductions depend on transom, sill type and, for inswing aluminum sills,
        ' the jamb-depth band.
        If sComponentOrientation = "Head" Or sComponentOrientation = "Sill" Then
          If sOperation = "Inswing" Then
            dCutLength = oSeg.CompLength - 3
          ElseIf sOperation = "Outswing" Then
            dCutLength = oSeg.CompLength - 2
          End If
        ElseIf sComponentOrientation = "LeftSide" Or sComponentOrientation = "RightSide" Then
          If sOperation = "Inswing" Then
            If bIsSwingingDoorTransom Then
              dCutLength = oSeg.CompLength - 3
            ElseIf sSillType = "ADA-compliant w/ Thermal Break" Then
              dCutLength = oSeg.CompLength - 1.234375
            ElseIf sSillType = "No Sill" Then
              dCutLength = oSeg.CompLength - 0.734375
            ElseIf sSillType.StartsWith("Aluminum") Then
              ' Example: a small-band inswing aluminum jamb of 80 gives 78.59375, and VistaLuxe
              ' 2.0 takes another 0.1875 to give 78.40625.
              If bJambDepthSmall Then
                dCutLength = oSeg.CompLength - 1.40625
              ElseIf bJambDepthMedium Then
                dCutLength = oSeg.CompLength - 1.3125
              ElseIf bJambDepthLarge Then
                dCutLength = oSeg.CompLength - 1.234375
              End If
              If bIsVistaLuxe2_0 Then
                dCutLength = dCutLength - 3 / 16
              End If
            End If
          ElseIf sOperation = "Outswing" Then
            If bIsSwingingDoorTransom Then
              dCutLength = oSeg.CompLength - 2
            ElseIf sSillType = "ADA-compliant w/ Thermal Break" Then
              dCutLength = oSeg.CompLength - 1.625
            ElseIf sSillType = "ADA-compliant w/o Thermal Break" Then
              dCutLength = oSeg.CompLength - 1.375
            ElseIf sSillType = "No Sill" Then
              dCutLength = oSeg.CompLength - 0.875
            ElseIf sSillType.StartsWith("Aluminum") Then
              dCutLength = oSeg.CompLength - 2.15625
            End If
          End If
        End If
        sPartDescriptionName = CSSharedFunctions.BOM_CreatePartDescription(sCompPartDescription, "", "", sComponentOrientation, False)
        sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
        CreatePartByLookup(oAssembly, "Weatherstrip", sPartMaterial, sPartMaterial, sPartDescriptionName, 1, "", sCompPartDescription, sProductSequenceCode, sInstructions, Nothing)

        If sOperation = "Inswing" Then
          'Exterior Stop Base
          sCompPartDescription = "Exterior Stop Base"
          ' The exterior stop base is always ordered in "Mill" color and finish, unlike the cover
          ' that follows, which takes the exterior color.
          sPartMaterial = "BU666"
          sPartDescriptionName = CSSharedFunctions.BOM_CreatePartDescription(sCompPartDescription, "", "Mill", sComponentOrientation, False)
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Mill"))
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", "Mill"))
          sInstructions.AddRange(AddBevelAndEdgeAngleInstructions(dInteriorExtensionSill, dInteriorExtensionJamb))
          If sComponentOrientation = "Head" Then
            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 13 / 32, 0, 0, -1.5, -19 / 32, -1.5, "", "", "", "HD", "", "", "", "", "", "", "", "", "", "", oComp)
          ElseIf sComponentOrientation = "Sill" Then
            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(13 / 32, 0, 0, 0, -19 / 32, -1.5, 0, -1.5, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oComp)
          Else 'Jamb
            ' The jamb bottom offset is the target total minus the -47/64 placement. A small
            ' aluminum band gives -45/32 + 47/64 = -0.671875. The totals -45/32, -21/16 and -79/64
            ' equal the inswing aluminum stop seal jamb deductions above. Sill types that are not
            ' listed keep an offset of 0.
            dInteriorStopSillPlacement = 0 - (47 / 64)
            dInteriorStopSillAdded = 0
            If bIsSwingingDoorTransom Then
              dInteriorStopSillAdded = -29 / 16 - dInteriorStopSillPlacement
            ElseIf sSillType.StartsWith("Aluminum") Then
              If bJambDepthSmall Then
                dInteriorStopSillAdded = -45 / 32 - dInteriorStopSillPlacement
              ElseIf bJambDepthMedium Then
                dInteriorStopSillAdded = -21 / 16 - dInteriorStopSillPlacement
              ElseIf bJambDepthLarge Then
                dInteriorStopSillAdded = -79 / 64 - dInteriorStopSillPlacement
              End If
              If bIsVistaLuxe2_0 Then
                dInteriorStopSillAdded = dInteriorStopSillAdded - 3 / 16
              End If
            ElseIf sSillType = "ADA-compliant w/ Thermal Break" Then
              dInteriorStopSillAdded = -79 / 64 - dInteriorStopSillPlacement
            End If
            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 13 / 32, 0, 13 / 32, dInteriorStopSillAdded, -19 / 32, dInteriorStopSillPlacement, -19 / 32, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oComp)
          End If
          CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDescriptionName, sPartMaterial, "Aluminum Extrusion", sCompPartDescription, 0, oComp, oWindow, oAssembly, oSegs, oSeg, sInstructions)

          'Exterior Stop Cover
          sCompPartDescription = "Exterior Jamb Stop Cover"
          ' Within this inswing branch exactly one jamb-depth flag is true, so one of the three
          ' band-specific covers always replaces the initial value.
          sPartMaterial = "9999"
          If bJambDepthSmall Then
            sPartMaterial = "BU654"
          ElseIf bJambDepthMedium Then
            sPartMaterial = "BU655"
          ElseIf bJambDepthLarge Then
            sPartMaterial = "BU656"
          End If
          sPartDescriptionName = CSSharedFunctions.BOM_CreatePartDescription(sCompPartDescription, "", sColor_Exterior, sComponentOrientation, False)
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sColor_Exterior))
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", sFinishType))
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", sMilenixColorCode_Exterior))
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation_Exterior))
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", sColor_QA_Exterior))
          sInstructions.AddRange(AddBevelAndEdgeAngleInstructions(dInteriorExtensionSill, dInteriorExtensionJamb))

          If sComponentOrientation = "Head" Or sComponentOrientation = "Sill" Then
            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(45 / 64, 0, 45 / 64, 0, -0.675, -1.375, -0.675, -1.375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oComp)
          Else 'Jamb
            ' The same target-minus-placement rule as the stop base, with a placement of -0.875.
            ' For example, a small aluminum band gives -25/16 + 0.875 = -0.6875 before any
            ' VistaLuxe 2.0 reduction.
            dInteriorStopSillPlacement = -0.875
            dInteriorStopSillAdded = 0
            If bIsSwingingDoorTransom Then
              dInteriorStopSillAdded = -1.75 - dInteriorStopSillPlacement
            ElseIf sSillType.StartsWith("Aluminum") Then
              If bJambDepthSmall Then
                dInteriorStopSillAdded = -25 / 16 - dInteriorStopSillPlacement
              ElseIf bJambDepthMedium Then
                dInteriorStopSillAdded = -47 / 32 - dInteriorStopSillPlacement
              ElseIf bJambDepthLarge Then
                dInteriorStopSillAdded = -89 / 64 - dInteriorStopSillPlacement
              End If
              If bIsVistaLuxe2_0 Then
                dInteriorStopSillAdded = dInteriorStopSillAdded - 3 / 16
              End If
            ElseIf sSillType = "ADA-compliant w/ Thermal Break" Then
              dInteriorStopSillAdded = -11 / 8 - dInteriorStopSillPlacement
            End If
            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 45 / 64, 0, 45 / 64, dInteriorStopSillAdded, -0.675, dInteriorStopSillPlacement, -0.675, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oComp)
          End If
          CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDescriptionName, sPartMaterial, "Aluminum Extrusion", sCompPartDescription, 0, oComp, oWindow, oAssembly, oSegs, oSeg, sInstructions)

          ' Because exterior door sills never reach this branch, the sill jamb stop cover is only
          ' added to the sill segment of non-door units.
          If sComponentOrientation = "Sill" Then
            'Exterior Sill Jamb Stop Cover
            sCompPartDescription = "Exterior Sill Jamb Stop Cover"
            sPartMaterial = "BU673"
            sPartDescriptionName = CSSharedFunctions.BOM_CreatePartDescription(sCompPartDescription, "", sColor_Exterior, sComponentOrientation, False)
            sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sColor_Exterior))
            sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", sFinishType))
            sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", sMilenixColorCode_Exterior))
            sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation_Exterior))
            sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", sColor_QA_Exterior))
            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(11 / 16, 0, 0, 0, -17 / 16, -1 - 49 / 128, -1 - 49 / 128, -1 - 49 / 128, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oComp)
            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDescriptionName, sPartMaterial, "Aluminum Extrusion", sCompPartDescription, 0, oComp, oWindow, oAssembly, oSegs, oSeg, sInstructions)
          End If

          'Extension jambs
          sCompPartDescription = "Extension Jamb"
          ' The extension jamb is a wood part carrying the frame and interior species and interior
          ' color. The exterior species is fixed to "-".
          sPartMaterial = "4509"

          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Frame Species", sSpecies))
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", sSpecies_Interior))
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", "-"))
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sColor_Interior))
          dPartWidth = 0
          ' The width uses the same depth bands as the jamb-depth flags, stepping by one inch per
          ' band. For example, a 2 1/8" frame at depth 6.0 gives 3 5/32 = 3.15625, and Num2Frac
          ' turns that value into the start of the description.
          If sFrameThickness = "2 1/8""" Then
            Select Case dSillToJambDepth
              Case Is < 5 + 15 / 16 : dPartWidth = 2 + 5 / 32
              Case Is < 6 + 15 / 16 : dPartWidth = 3 + 5 / 32
              Case Else : dPartWidth = 4 + 5 / 32
            End Select
          Else
            Select Case dSillToJambDepth
              Case Is < 5 + 9 / 16 : dPartWidth = 1 + 25 / 32
              Case Is < 6 + 9 / 16 : dPartWidth = 2 + 25 / 32
              Case Else : dPartWidth = 3 + 25 / 32
            End Select
          End If
          sPartDescriptionName = CSSharedFunctions.BOM_CreatePartDescription(CommonConstants.Num2Frac(dPartWidth) & """ " & sCompPartDescription, sSpecies_Interior, "", sComponentOrientation, False)
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Part Width", CStr(dPartWidth)))

          ' The sill-end bevel addition depends on transom or sill type. Aluminum sills get 15/32,
          ' or 15/32 + 3/16 = 21/32 on VistaLuxe 2.0. Unlisted sill types get 0.
          dBevelAdded = 0
          If bIsSwingingDoorTransom Then
            dBevelAdded = 0.875
          ElseIf sSillType.StartsWith("Aluminum") Then
            dBevelAdded = 15 / 32
            If bIsVistaLuxe2_0 Then
              dBevelAdded = dBevelAdded + 3 / 16
            End If
          ElseIf sSillType = "ADA-compliant w/ Thermal Break" Then
            dBevelAdded = 0.5
          End If

          CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(dBevelAdded, 0.875, 0.875, 0.875, 0, 0, 0, 0, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oComp)
          CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDescriptionName, sPartMaterial, "Wood Part", sCompPartDescription, 0, oComp, oWindow, oAssembly, oSegs, oSeg, sInstructions)
        ElseIf sOperation = "Outswing" Then
          'Interior stops
          sCompPartDescription = "Interior Stop"
          ' Outswing units get wood interior stops in place of the exterior stop base, covers and
          ' extension jamb.
          sPartMaterial = "2716"
          sPartDescriptionName = CSSharedFunctions.BOM_CreatePartDescription(sCompPartDescription, sSpecies_Interior, "", sComponentOrientation, False)
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Frame Species", sSpecies))
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", sSpecies_Interior))
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", "-"))
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", sColor_Interior))
          If sComponentOrientation = "Head" Or sComponentOrientation = "Sill" Then
            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(93 / 128, 0, 93 / 128, 0, -83 / 128, -1.375, -83 / 128, -1.375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oComp)
          Else 'Jambs Only
            ' The jamb bottom offset is again the target minus the -7/8 placement. An aluminum
            ' sill gives -13/8 + 7/8 = -0.75, and "No Sill" keeps 0.
            dInteriorStopSillPlacement = 0 - (7 / 8)
            dInteriorStopSillAdded = 0
            If bIsSwingingDoorTransom Then
              dInteriorStopSillAdded = -7 / 4 - dInteriorStopSillPlacement
            ElseIf sSillType.StartsWith("Aluminum") Then
              dInteriorStopSillAdded = -13 / 8 - dInteriorStopSillPlacement
            ElseIf sSillType = "ADA-compliant w/ Thermal Break" Then
              dInteriorStopSillAdded = -11 / 8 - dInteriorStopSillPlacement
            ElseIf sSillType = "ADA-compliant w/o Thermal Break" Then
              dInteriorStopSillAdded = -9 / 8 - dInteriorStopSillPlacement
            End If
            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 93 / 128, 0, 93 / 128, dInteriorStopSillAdded, -83 / 128, dInteriorStopSillPlacement, -83 / 128, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oComp)
          End If
          CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDescriptionName, sPartMaterial, "Wood Part", sCompPartDescription, 0, oComp, oWindow, oAssembly, oSegs, oSeg, sInstructions)

          'Interior stop holders
          sCompPartDescription = "Interior Jamb Stop Holder"
          ' The holder is cut to the segment length less 2 on head and sill, so 72 gives 70. Jamb
          ' deductions match the outswing stop seal allowances except for aluminum sills, which
          ' take 1.875 here against 2.15625 there.
          sPartMaterial = "B5616"
          dCutLength = 0

          If sComponentOrientation = "Head" Or sComponentOrientation = "Sill" Then
            dCutLength = oSeg.CompLength - 2.0
          ElseIf sComponentOrientation = "LeftSide" Or sComponentOrientation = "RightSide" Then
            If bIsSwingingDoorTransom Then
              dCutLength = oSeg.CompLength - 2
            ElseIf sSillType = "ADA-compliant w/ Thermal Break" Then
              dCutLength = oSeg.CompLength - 1.625
            ElseIf sSillType = "ADA-compliant w/o Thermal Break" Then
              dCutLength = oSeg.CompLength - 1.375
            ElseIf sSillType = "No Sill" Then
              dCutLength = oSeg.CompLength - 0.875
            ElseIf sSillType.StartsWith("Aluminum") Then
              dCutLength = oSeg.CompLength - 1.875
            End If
          End If

          sPartDescriptionName = CSSharedFunctions.BOM_CreatePartDescription(sCompPartDescription, "", "", sComponentOrientation, False)
          sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
          CreatePartByLookup(oAssembly, "Vinyl Component", sPartMaterial, sPartMaterial, sPartDescriptionName, 1, "", sCompPartDescription, sProductSequenceCode, sInstructions, Nothing)

        End If
      Else 'Is exterior door

        'Foam Pads-Vinyl parts
        CreatePartByLookup(oAssembly, "Foam", "BFMMD", "5056360", "Frame/Sill Foam Pad", 2, "", "Frame/Sill Foam Pad", sProductSequenceCode, Nothing, Nothing)

        'Create Head and Jamb sill vinyl parts and foam cover and connection barbs
        CreateBOMParts_VistaLuxe_Sill(oWindow, oAssembly, oSegs, oSeg)
      End If
    Next

    ' These foam and barb parts are added once per unit after all segments, and only for inswing
    ' units that are not all-stat. The astragal seal, base and barb are added only when there are
    ' two panels.
    If sOperation = "Inswing" And bIsAllStatWindow = False Then
      'Weatherstrip Puff sponge pad
      CreatePartByLookup(oAssembly, "Foam", "B5820", "5144550", "Weatherstrip Pile Pad", 1, "", "Weatherstrip Pile Pad", sProductSequenceCode, Nothing, Nothing)
      If oWindows.Count = 2 Then
        'Astragal Pile Seal
        CreatePartByLookup(oAssembly, "Foam", "BFMDR", "5157220", "Frame Astragal Pile Seal", 1, "", "Frame Astragal Pile Seal", sProductSequenceCode, Nothing, Nothing)
        'Astragal base pad
        CreatePartByLookup(oAssembly, "Foam", "BFMDR", "5157140", "Frame Astragal Seal Base", 1, "", "Frame Astragal Seal Base", sProductSequenceCode, Nothing, Nothing)
        'Add Connection Barbs
        sCompPartDescription = "Connection Barb"
        sPartDescriptionName = CSSharedFunctions.BOM_CreatePartDescription(sCompPartDescription, "", "", "", False)
        sPartMaterial = "B5211"
        sComponent_Suffix = "5157550"
        ' The barb is a fixed 2 1/2 piece. It is looked up with a separate suffix value instead of
        ' repeating the material, as the other lookups do.
        dCutLength = 2 + 1 / 2
        sInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
        CreatePartByLookup(oAssembly, "Vinyl Component", sPartMaterial, sComponent_Suffix, sPartDescriptionName, 1, "", sCompPartDescription, sProductSequenceCode, sInstructions, Nothing)
      End If
    End If

    ' Core instructions are added after every part has been created and before the parts are
    ' re-sorted.
    AddVistaLuxeCoreInstructions(oWindow, oAssembly)

    'Redo the sort so that new parts are not at the end
    oAssembly.Parts.Sort()

  End Sub

#End Region

End Class
