' Adds the frame parts of a folding door unit to oAssembly, driven by configuration answers read
' from the window and from ParentWrapping. Wood jambs or hidden jambs with aluminium extrusions,
' interior stops, extension adapters, head block, head track and screen track covers are each
' built the same way: their instructions are loaded into one shared instruction list, then
' CreatePartsWithDimensions is called with a name, a profile value, a side, a width, four offsets
' and two end joints. Series, door sill, frame thickness, screen location, screen type, backset
' and panel counts decide which profiles and offsets are used. Parts still lacking a Cut Length
' are then measured against FrameSegments in one pass. After that, a walk round the segments adds
' weatherstrip and filler parts with cut lengths derived from the unit width and height.
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Adds the folding door frame parts to oAssembly. These are the head and side jambs or hidden
    ''' jambs with aluminium extrusions, interior stops, extension adapters, the head block, head
    ''' track, screen track covers, weatherstrip and filler covers. Parts without an explicit cut
    ''' length are then measured against FrameSegments. Parts are appended to oAssembly.Parts in the
    ''' order they are created here.
    ''' </summary>
    Private Sub CreateBOMParts_FoldingDoorFrame(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal FrameSegments() As CompSegment)
        ' CType throws an InvalidCastException when ParentCommon holds an object that is not a
        ' ParadigmPlus.VSACommon, so an unexpected parent object stops the method here, before any
        ' answer is read and before any part is added to oAssembly.
        Dim oVSACommon As ParadigmPlus.VSACommon = CType(oWindow.ParentCommon, ParadigmPlus.VSACommon)
        ' Only these two exact series names take the aluminium-clad frame branch. That branch has
        ' a hidden 2580 wood jamb plus BU701 extrusions. Every other series gets the visible 2581
        ' wood jambs. The comparison is case-sensitive, and Or evaluates both sides.
        Dim strCollection As Boolean = oWindow.SeriesName.ToString = "Ultra Series" Or oWindow.SeriesName.ToString = "VistaLuxe Collection"

        ' One list object, created once further down, is handed to every CreatePartsWithDimensions
        ' call in this method. Each call is preceded by the instructions for that part: class,
        ' species, colour, parent assembly and, for some parts, width or visibility. A new frame
        ' part added to this method should follow the same pattern and load its own instructions
        ' immediately before its own call.
        Dim oCompInstructionList As MultiLevelBomInstructionList

        Dim oAlumSFCodes As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim oSashSFCodes As CSSharedFunctions.MilenixSpeciesFinishColorInfo

        ' decJambDepth is the numeric form of the Jamb Depth answer. Its only reader is the
        ' adapter length choice further down, which tests the band above 6.5625 up to and
        ' including 7.0625. For example, 7 falls inside that band, while 6.5625 itself does not.
        Dim decJambDepth As Single
        Dim decLeftPocketOffset As Single
        Dim decRightPocketOffset As Single

        ' strBackset matters only when it is exactly "35 mm". That value opens the panel-count
        ' test that can switch one side stop to the narrower odd-panel profile. Any other backset
        ' leaves both odd-panel flags False.
        Dim strBackset As String
        Dim strNosing As String
        Dim strColorAbbrev As String
        Dim strColor As String
        Dim strColor_QA As String
        Dim strColorMilenix As String
        Dim strExteriorColorFinishDescription As String
        Dim strExteriorSpeciesMilenix As String
        Dim strFinish_Type As String
        ' Read just before the head track is created and used only in the test that decides
        ' whether the head track gets the length rounding group instruction.
        Dim strFloatingPanels As String
        Dim strFrameSpeciesMilenix As String
        Dim strFrameThickness As String
        ' These two start from the head track answers and are rewritten by the primer, fallback
        ' and suffix rules before the head track call. The final pair is what is written as the
        ' head track's Color and Finish Type.
        Dim strTrackColor As String
        Dim strTrackFinishType As String
        Dim strFrameInstallationContext As String
        Dim strInteriorSpeciesDescription As String
        Dim strInteriorSpeciesMilenix As String
        Dim strSashInteriorSpeciesDescription As String
        Dim strJambDepth As String
        Dim strSashFrameInstallContext As String
        Dim strPleatedRetractableSlidingScreenType As String
        ' Computed once and passed unchanged to every CreatePartByLookup call in the segment loop
        ' at the end, so all weatherstrip and filler parts created there share the same sequence
        ' code.
        Dim strSequenceCode As String
        ' A scratch value reused for the interior stop profile and later for each segment part. It
        ' is reassigned before each use, so a value chosen for one part does not leak into the
        ' next.
        Dim strPartNumber As String
        Dim strScreen As String
        Dim strScreenMountingLocation As String
        Dim strScreenOperation As String
        Dim strStationaryPanels As String
        Dim strUnitType As String
        Dim strVintage As String

        Dim blnOddRightPanels As Boolean
        Dim blnOddLeftPanels As Boolean
        ' Both flags hold the result of CC_IsOneWide for the same window. strOneWideUnit feeds the
        ' stop profile, stationary filler and filler cover rules, and strOneWide feeds only the
        ' head track rounding test.
        Dim strOneWide As Boolean
        Dim strOneWideUnit As Boolean

        Dim oTrackPart As MultilevelBomPart
        Dim strNumberLeft As String
        Dim strNumberRight As String
        ' Holds either "Jamb Mounted Screen" or the pocket form. It is appended to each
        ' jamb-mounted cover's part name, and it also selects between the fixed-offset and
        ' pocket-offset head cover calls.
        Dim strScreenDescription As String
        Dim oPart As MultilevelBomPart
        ' Receives the measured segments for one part at a time inside the measuring loop. It is
        ' replaced on every pass and rotated before being written back to that part.
        Dim aTubeAndLengths() As CompSegment
        Dim varTubeSpecialInstructions As String
        ' i and j index the previous and next segment around k in the segment loop, wrapping at
        ' both ends of FrameSegments.
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        ' Rebuilt for each frame segment in the loop at the end and shared by all weatherstrip and
        ' filler parts created for that segment.
        Dim oInstructionList As TormeVex.MultilevelBomInstructionList
        Dim oNextSeg As CompSegment
        Dim oPrevSeg As CompSegment
        Dim oCurrSeg As CompSegment
        ' Holds each segment part's cut length. It is a Single, so fractional results such as
        ' 117.875 are kept as they are when written to the Cut Length instruction.
        Dim intVertOnHead As Single
        Dim intHorOnRightSide As Single
        Dim strOrientationNext_sash As String
        Dim strPartOrientation As String
        Dim strDescription_sash As String
        ' The search group for each segment part. The same value is passed to
        ' BOM_CreatePartDescription and to CreatePartByLookup, so a part's description and its
        ' lookup stay in step.
        Dim strSearchCriteria_sash As String
        Dim strOrientationPrev_sash As String
        Dim strOrientationCurr_sash As String
        Dim strWSColor As String
        ' Set only for the head track weatherstrip, where it copies that part's cut length into a
        ' separate Part Length instruction.
        Dim decPartLength As Single

        ' The door sill answer comes from ParentWrapping, not from the window. A value containing
        ' "Recessed" (case-sensitive) switches every side part below to its recessed variant.
        Dim strDoorSill As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")

        'Frame-------------------------------------------------------------------------------------------------------------------------

        strFrameInstallationContext = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")

        strSashFrameInstallContext = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")

        ' The thickness answer is compared later with the exact text 1 3/4 followed by an inch
        ' mark. The VB literal "1 3/4""" writes that mark as a doubled quote. Any other answer,
        ' including an empty one, falls through to the branch that builds 2589 stops.
        strFrameThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True, "")

        ' strScreen decides whether the jamb-mounted cover branch runs. It must be non-empty and
        ' must not contain "No Screen". It is not consulted at all when the screen is mounted on
        ' the frame.
        strScreen = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")

        ' Two exact values steer the code. "Frame" selects the frame-mounted stops, head block and
        ' track covers, and the 4693 side adapter length for the two Brio kits. "Extension Jamb
        ' with Pocket" selects the pocket-offset head covers. Any other value, empty included,
        ' takes the non-frame path.
        strScreenMountingLocation = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Mounting Location", True, "")

        ' Only "Single (Retracts Left)" and "Single (Retracts Right)" are acted on, and only in
        ' the 1 3/4 inch frame-mounted stop branch, where they pick which jamb cover is added.
        strScreenOperation = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Operation", True, "")

        strSequenceCode = CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

        strJambDepth = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")

        ' The jamb depth answer is converted to a number once here. Only this numeric form is used
        ' afterwards.
        decJambDepth = Frac2Num(strJambDepth)

        ' The screen type decides head block, track cover and side adapter choices. Three exact
        ' values are recognised. Any other value, including an empty one, adds no head block for a
        ' frame-mounted screen and no screen track covers in either screen branch.
        strPleatedRetractableSlidingScreenType = CustomString("ReturnPleatedRetractableSlidingScreenType", oWindow.ParentCommon, CType(oWindow, Window))

        strNosing = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile", True, "")

        ' Vintage is compared with "Pre-#719" as exact text. Any other value, including an empty
        ' answer, counts as not Pre-#719. In that case the 2549 stops, the stationary panel filler
        ' and the filler covers are added when the one-wide and Stationary Panels conditions also
        ' hold.
        strVintage = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True, "")

        ' Starts empty. The first real value is assigned in the stop branches below, before any
        ' call reads it.
        strPartNumber = ""

        strUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")

        ' Must be exactly "Yes" for the 2549 stops, the stationary panel filler and the filler
        ' covers. It is also one of the three triggers for the head track rounding group.
        strStationaryPanels = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Stationary Panels", True, "")

        ' strOneWideUnit is one of three conditions, together with vintage and Stationary Panels,
        ' that choose the 2549 stops, the B5610 side filler and the 2797 filler covers.
        strOneWideUnit = CC_IsOneWide(CType(oWindow, Window))

        ' Runs before the species reads below, which take their values from the assembly's
        ' instructions by name.
        AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)

        ' Created after the assembly-level species instructions are written and not replaced
        ' afterwards. Every frame part below takes its per-part instructions from this one object.
        oCompInstructionList = New TormeVex.MultilevelBomInstructionList

        ' Set up species codes:
        strFrameSpeciesMilenix = GetInstructionValues(oAssembly.Instructions("Frame Species"))
        ' Frame species is written on every wood part below. Interior and exterior species go into
        ' the matching instruction slot, and a part that does not take one of them gets "-" in
        ' that slot instead, as the stops and jambs do.
        strInteriorSpeciesMilenix = GetInstructionValues(oAssembly.Instructions("Interior Species"))
        strExteriorSpeciesMilenix = GetInstructionValues(oAssembly.Instructions("Exterior Species"))
        ' Exterior Color and Finish Type are written directly onto each aluminium extrusion. They
        ' are also the fallback track colour and finish when the head track finish answer is
        ' empty.
        strColorMilenix = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
        strFinish_Type = GetInstructionValues(oAssembly.Instructions("Finish Type"))

        ' The exterior codes supply the colour code, abbreviation and QA colour for every
        ' aluminium extrusion. The interior codes supply the finish description used on interior
        ' wood parts.
        oAlumSFCodes = CSSharedFunctions.GetSpeciesFinishColorDescription(CType(oWindow, Window), "Frame", "Exterior", True)
        ' oSashSFCodes is read only for its ColorFinish. That value becomes the interior
        ' description written on stops, adapters, head blocks, screen covers and filler parts.
        oSashSFCodes = CSSharedFunctions.GetSpeciesFinishColorDescription(CType(oWindow, Window), "Frame", "Interior", True)

        strColor = oAlumSFCodes.ColorCode
        strColorAbbrev = oAlumSFCodes.ColorAbbreviation
        ' Color_QA is written on the aluminium extrusions. The head track's instructions do not
        ' include it.
        strColor_QA = oAlumSFCodes.Color_QA
        strInteriorSpeciesDescription = oSashSFCodes.ColorFinish
        ' The exterior finish description is used as Color on the head track cover and the nosing
        ' pieces, and after the slash in Heritage Series jamb descriptions.
        strExteriorColorFinishDescription = oAlumSFCodes.ColorFinish
        strSashInteriorSpeciesDescription = strInteriorSpeciesDescription
        ' Heritage Series jambs carry a combined "interior/exterior" description. Every other
        ' series uses the interior description alone. Interior stops and covers always use the
        ' plain interior description.
        If oWindow.SeriesName = "Heritage Series" Then
            ' For example, an interior description "Clear" and an exterior finish "Black" give the
            ' jamb description "Clear/Black".
            strSashInteriorSpeciesDescription = strSashInteriorSpeciesDescription & "/" & strExteriorColorFinishDescription
        End If

        ' Both offsets are used only by the jamb-mounted pocket head covers further down.
        decLeftPocketOffset = CustomValue("ReturnFDLeftPocketOffset", oWindow.ParentCommon, oWindow)
        ' The two offsets are independent. The left one is added into the third dimension argument
        ' of a pocket head cover, and the right one into the fifth. Neither affects any other
        ' part.
        decRightPocketOffset = CustomValue("ReturnFDRightPocketOffset", oWindow.ParentCommon, oWindow)

        ' strCollection is True only for the two series named above. This Not branch therefore
        ' covers every other series, including any whose name differs from those two only in case
        ' or spacing.
        If Not strCollection Then
            'Frame-------------------------------------------------------------------------------------------------------------------------

            oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Part Class", "Wood Part"))
            ' This block feeds the wood head jamb. Its Color is the jamb description, which for
            ' Heritage Series also carries the exterior finish after a slash.
            oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", "-"))
            oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", strExteriorSpeciesMilenix))
            oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
            ' Part Width 5.625 is written as a number. The same value is written for the head jamb
            ' and for both side jambs of each sill variant in this branch.
            oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Part Width", 5.625))
            oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", strSashInteriorSpeciesDescription))
            ' Wood-branch head and side jambs use profile 2581 and set a Part Width of 5.625. The
            ' aluminium branch instead marks its 2580 jambs with "Non-Visible Part" and sets no
            ' width.
            CreatePartsWithDimensions("Frame Head Jamb", "2581", "Head", 1.0625, 1.0625, 0, 1.0625, 0, "LapHeadThrough", "LapSillThrough", "Head Jamb", oWindow, oAssembly, oCompInstructionList)
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strExteriorSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpeciesMilenix))
            oCompInstructionList.Add(New TormeVex.MultilevelBomInstruction("Color", strExteriorColorFinishDescription))
            oCompInstructionList.Add(New TormeVex.MultilevelBomInstruction("Parent Assembly", "Frame"))
            ' The head track cover takes the exterior species for both faces and the exterior
            ' colour description, unlike the jambs, which use "-" on the interior face.
            CreatePartsWithDimensions("Exterior Head Track Cover", "2587", "Head", 1.96875, 0, -1.0625, 3.03125, -1.0625, "LapSideThrough", "LapSideThrough", "Head Track Cover", oWindow, oAssembly, oCompInstructionList)
            ' This takes whatever part is last in oAssembly.Parts, so it depends on the call just
            ' above having appended the head track cover at the end. Any part created between that
            ' call and this line would be picked up here instead.
            oTrackPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
            ' Clad-Pro nosing pieces are added only when the Clad Profile answer is exactly "Yes",
            ' and only in the wood-frame branch.
            If strNosing = "Yes" Then
                ' The nosing instructions mirror the head track cover's, except for the interior
                ' species slot, which gets "-" here rather than the exterior species.
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Color", strExteriorColorFinishDescription))
                oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                ' The head nosing passes 0.9375 as its width and at both offset positions, 0 in
                ' the other two dimension arguments, and is mitred at both ends.
                CreatePartsWithDimensions("Frame Nosing Clad-Pro Head", "2715", "Head", 0.9375, 0.9375, 0, 0.9375, 0, "Miter", "Miter", "Frame Nosing Clad-Pro", oWindow, oAssembly, oCompInstructionList)
            End If

            ' The non-recessed side jambs pass -1.25 in the second dimension argument, where the
            ' recessed branch passes 0. All other arguments of the two variants are the same.
            If Not strDoorSill.Contains("Recessed") Then
                ' Each side jamb gets its own full instruction set, repeated line for line from
                ' the left to the right side. Only the part name and the side argument differ
                ' between the two calls.
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Color", strSashInteriorSpeciesDescription))
                oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Width", 5.625))
                CreatePartsWithDimensions("Frame Left Side Jamb", "2581", "LeftSide", 1.0625, -1.25, 1.0625, -0.8125, 1.0625, "LapHeadThrough", "LapSillThrough", "Side Jamb", oWindow, oAssembly, oCompInstructionList)
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Color", strSashInteriorSpeciesDescription))
                oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Width", 5.625))
                CreatePartsWithDimensions("Frame Right Side Jamb", "2581", "RightSide", 1.0625, -1.25, 1.0625, -0.8125, 1.0625, "LapHeadThrough", "LapSillThrough", "Side Jamb", oWindow, oAssembly, oCompInstructionList)

                ' Side nosing follows the same sill rule as the jambs: non-recessed pieces pass
                ' -1.28125 in the second dimension argument, and recessed ones pass 0.
                If strNosing = "Yes" Then
                    oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", "-"))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpeciesMilenix))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Color", strExteriorColorFinishDescription))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                    ' Side nosing mitres at the head, matching the mitred head nosing, and laps
                    ' through at the sill. It keeps 0 in the fourth dimension argument, where the
                    ' side jambs pass -0.8125.
                    CreatePartsWithDimensions("Frame Nosing Clad-Pro Left Side", "2715", "LeftSide", 0.9375, -1.28125, 0.9375, 0, 0.9375, "Miter", "LapSillThrough", "Frame Nosing Clad-Pro", oWindow, oAssembly, oCompInstructionList)
                    oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", "-"))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpeciesMilenix))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Color", strExteriorColorFinishDescription))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                    CreatePartsWithDimensions("Frame Nosing Clad-Pro Right Side", "2715", "RightSide", 0.9375, -1.28125, 0.9375, 0, 0.9375, "Miter", "LapSillThrough", "Frame Nosing Clad-Pro", oWindow, oAssembly, oCompInstructionList)
                End If
            Else
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Color", strSashInteriorSpeciesDescription))
                oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Width", 5.625))
                CreatePartsWithDimensions("Frame Left Side Jamb", "2581", "LeftSide", 1.0625, 0, 1.0625, -0.8125, 1.0625, "LapHeadThrough", "LapSillThrough", "Side Jamb", oWindow, oAssembly, oCompInstructionList)
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Color", strSashInteriorSpeciesDescription))
                oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Width", 5.625))
                CreatePartsWithDimensions("Frame Right Side Jamb", "2581", "RightSide", 1.0625, 0, 1.0625, -0.8125, 1.0625, "LapHeadThrough", "LapSillThrough", "Side Jamb", oWindow, oAssembly, oCompInstructionList)
                If strNosing = "Yes" Then
                    oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", "-"))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpeciesMilenix))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Color", strExteriorColorFinishDescription))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                    CreatePartsWithDimensions("Frame Nosing Clad-Pro Left Side", "2715", "LeftSide", 0.9375, 0, 0.9375, 0, 0.9375, "Miter", "LapSillThrough", "Frame Nosing Clad-Pro", oWindow, oAssembly, oCompInstructionList)
                    oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", "-"))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpeciesMilenix))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Color", strExteriorColorFinishDescription))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                    CreatePartsWithDimensions("Frame Nosing Clad-Pro Right Side", "2715", "RightSide", 0.9375, 0, 0.9375, 0, 0.9375, "Miter", "LapSillThrough", "Frame Nosing Clad-Pro", oWindow, oAssembly, oCompInstructionList)
                End If
            End If
        Else
            'Frame-------------------------------------------------------------------------------------------------------------------------

            oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Part Class", "Wood Part"))
            oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", "-"))
            oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", strExteriorSpeciesMilenix))
            oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
            oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Non-Visible Part", "True"))
            ' In the aluminium branch the hidden wood jamb sits behind the BU701 extrusion. The
            ' extrusions take the exterior colour codes, and their ends are mitred at the head.
            CreatePartsWithDimensions("Frame Head Jamb", "2580", "Head", 0.953125, 0, -0.125, 0.953125, -0.125, "LapHeadThrough", "LapSillThrough", "Head Jamb", oWindow, oAssembly, oCompInstructionList)
            ' Extrusion instructions carry no species. They take colour, finish type, colour code,
            ' abbreviation and QA colour, in that order, from values computed once above.
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color", strColorMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Finish Type", strFinish_Type))
            oCompInstructionList.Add(New MultilevelBomInstruction("Milenix Color Code", strColor))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color Abbreviation", strColorAbbrev))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color_QA", strColor_QA))
            ' The head extrusion passes 0 in the third and fifth dimension arguments, where the
            ' hidden head jamb passes -0.125. Its width is 1.0625 against the jamb's 0.953125.
            CreatePartsWithDimensions("Head Extrusion", "BU701", "Head", 1.0625, 0, 0, 1.0625, 0, "Miter", "Miter", "Frame Extrusion", oWindow, oAssembly, oCompInstructionList)

            ' As in the wood branch, the non-recessed hidden jambs and side extrusions pass -1.25
            ' in the second dimension argument, and the recessed ones pass 0.
            If Not strDoorSill.Contains("Recessed") Then
                ' Non-recessed aluminium branch: the two hidden wood side jambs are added first,
                ' then the two side extrusions, and oAssembly.Parts keeps that order.
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpeciesMilenix))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Non-Visible Part", "True"))
                ' Hidden side jambs use 0.953125 where the visible 2581 jambs use 1.0625. Like the
                ' visible jambs, they pass -0.8125 in the fourth dimension argument.
                CreatePartsWithDimensions("Frame Left Side Jamb", "2580", "LeftSide", 0.953125, -1.25, 0.953125, -0.8125, 0.953125, "LapHeadThrough", "LapSillThrough", "Side Jamb", oWindow, oAssembly, oCompInstructionList)

                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpeciesMilenix))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Non-Visible Part", "True"))
                CreatePartsWithDimensions("Frame Right Side Jamb", "2580", "RightSide", 0.953125, -1.25, 0.953125, -0.8125, 0.953125, "LapHeadThrough", "LapSillThrough", "Side Jamb", oWindow, oAssembly, oCompInstructionList)

                ' Each side extrusion receives its own copy of the seven aluminium instructions.
                ' The right side repeats the left exactly, apart from its name and side.
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", strColorMilenix))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", strFinish_Type))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", strColor))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", strColorAbbrev))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", strColor_QA))
                ' The side extrusions mitre at the head and lap through at the sill, matching the
                ' mitred head extrusion.
                CreatePartsWithDimensions("Left Side Extrusion", "BU701", "LeftSide", 1.0625, -1.25, 1.0625, 0, 1.0625, "Miter", "LapSillThrough", "Frame Extrusion", oWindow, oAssembly, oCompInstructionList)

                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", strColorMilenix))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", strFinish_Type))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", strColor))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", strColorAbbrev))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", strColor_QA))
                CreatePartsWithDimensions("Right Side Extrusion", "BU701", "RightSide", 1.0625, -1.25, 1.0625, 0, 1.0625, "Miter", "LapSillThrough", "Frame Extrusion", oWindow, oAssembly, oCompInstructionList)
            Else
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpeciesMilenix))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Non-Visible Part", "True"))
                CreatePartsWithDimensions("Frame Left Side Jamb", "2580", "LeftSide", 0.953125, 0, 0.953125, -0.8125, 0.953125, "LapHeadThrough", "LapSillThrough", "Side Jamb", oWindow, oAssembly, oCompInstructionList)

                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpeciesMilenix))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Non-Visible Part", "True"))
                CreatePartsWithDimensions("Frame Right Side Jamb", "2580", "RightSide", 0.953125, 0, 0.953125, -0.8125, 0.953125, "LapHeadThrough", "LapSillThrough", "Side Jamb", oWindow, oAssembly, oCompInstructionList)

                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", strColorMilenix))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", strFinish_Type))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", strColor))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", strColorAbbrev))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", strColor_QA))
                CreatePartsWithDimensions("Left Side Extrusion", "BU701", "LeftSide", 1.0625, 0, 1.0625, 0, 1.0625, "Miter", "LapSillThrough", "Frame Extrusion", oWindow, oAssembly, oCompInstructionList)

                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", strColorMilenix))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", strFinish_Type))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", strColor))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", strColorAbbrev))
                oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", strColor_QA))
                CreatePartsWithDimensions("Right Side Extrusion", "BU701", "RightSide", 1.0625, 0, 1.0625, 0, 1.0625, "Miter", "LapSillThrough", "Frame Extrusion", oWindow, oAssembly, oCompInstructionList)
            End If
        End If

        ' Both flags are reset before the backset test, so a backset other than "35 mm" leaves
        ' every side stop on its regular profile.
        blnOddRightPanels = False
        blnOddLeftPanels = False
        strBackset = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Backset", True, "")

        ' The odd-panel flags are set only with the "35 mm" backset. One side must have "0" panels
        ' and the other "1", "3", "5" or "7". Counts are compared as text, so any other value,
        ' including 9 or an empty answer, leaves both flags False. The two flags can never both be
        ' True.
        If strBackset = "35 mm" Then
            strNumberLeft = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Left Panels", True, "")

            strNumberRight = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Right Panels", True, "")

            ' For example, 0 left and 3 right panels set blnOddRightPanels, 5 left and 0 right set
            ' blnOddLeftPanels, and 2 left and 0 right set neither. "0" on both sides also sets
            ' neither, and "03" does not match "3".
            If strNumberLeft = "0" AndAlso (strNumberRight = "1" Or strNumberRight = "3" Or strNumberRight = "5" Or strNumberRight = "7") Then
                blnOddRightPanels = True
            ElseIf strNumberRight = "0" AndAlso (strNumberLeft = "1" Or strNumberLeft = "3" Or strNumberLeft = "5" Or strNumberLeft = "7") Then
                blnOddLeftPanels = True
            End If
        End If

        'Sash----------------------------------------------------------------------------------------------------------------------

        If strFrameThickness = "1 3/4""" And strScreenMountingLocation <> "Frame" Then
            ' Three stop branches follow: 1 3/4 inch thickness without a frame-mounted screen, 1
            ' 3/4 inch with one, and every other thickness. Each adds one head stop and two side
            ' stops, and only the frame-mounted branch can add a jamb cover as well.
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
            oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))

            ' Profile 2549 is used only when the vintage is not exactly "Pre-#719", the unit is
            ' one wide, and Stationary Panels is "Yes". Every other combination uses 2582. The
            ' same test is repeated for each side stop, so all three stops agree.
            If strVintage <> "Pre-#719" AndAlso strOneWideUnit AndAlso strStationaryPanels = "Yes" Then
                strPartNumber = "2549"
            Else
                strPartNumber = "2582"
            End If

            ' The head stop uses the same 2549/2582 rule as the side stops. It is never replaced
            ' by the odd-panel profile.
            CreatePartsWithDimensions("Interior Head Stop", strPartNumber, "Head", 0.75, 0, -1.0625, 3.78125, -1.0625, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)

            ' Side stops follow the sill rule used for the jambs: -1.90625 in the second dimension
            ' argument for a non-recessed sill and 0 for a recessed one. The other dimension
            ' arguments are the same in both cases.
            If Not strDoorSill.Contains("Recessed") Then
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                ' Odd right panels change the left-side stop, not the right one. That stop becomes
                ' the 2529 profile at 0.625 instead of 0.75. The right-side stop changes in the
                ' same way only for odd left panels.
                If blnOddRightPanels Then
                    ' The 2529 odd-panel stop replaces the regular profile outright. When the flag
                    ' is set, the 2549/2582 test is not run for this side.
                    CreatePartsWithDimensions("Interior Left Side Stop", "2529", "LeftSide", 0.625, -1.90625, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                Else
                    ' For the regular left stop, the 2549/2582 test runs again here. It gives the
                    ' same answer as for the head stop, because none of its three inputs has
                    ' changed since then.
                    If strVintage <> "Pre-#719" AndAlso strOneWideUnit AndAlso strStationaryPanels = "Yes" Then
                        strPartNumber = "2549"
                    Else
                        strPartNumber = "2582"
                    End If
                    CreatePartsWithDimensions("Interior Left Side Stop", strPartNumber, "LeftSide", 0.75, -1.90625, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                End If
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                If blnOddLeftPanels Then
                    CreatePartsWithDimensions("Interior Right Side Stop", "2529", "RightSide", 0.625, -1.90625, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                Else
                    If strVintage <> "Pre-#719" AndAlso strOneWideUnit AndAlso strStationaryPanels = "Yes" Then
                        strPartNumber = "2549"
                    Else
                        strPartNumber = "2582"
                    End If
                    CreatePartsWithDimensions("Interior Right Side Stop", strPartNumber, "RightSide", 0.75, -1.90625, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                End If
            Else
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                If blnOddRightPanels Then
                    ' With a recessed sill the odd-panel stop keeps profile 2529 and its 0.625
                    ' width. Only the second dimension argument changes, to 0.
                    CreatePartsWithDimensions("Interior Left Side Stop", "2529", "LeftSide", 0.625, 0, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                Else
                    If strVintage <> "Pre-#719" AndAlso strOneWideUnit AndAlso strStationaryPanels = "Yes" Then
                        strPartNumber = "2549"
                    Else
                        strPartNumber = "2582"
                    End If

                    CreatePartsWithDimensions("Interior Left Side Stop", strPartNumber, "LeftSide", 0.75, 0, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                End If
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                If blnOddLeftPanels Then
                    CreatePartsWithDimensions("Interior Right Side Stop", "2529", "RightSide", 0.625, 0, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                Else
                    If strVintage <> "Pre-#719" AndAlso strOneWideUnit AndAlso strStationaryPanels = "Yes" Then
                        strPartNumber = "2549"
                    Else
                        strPartNumber = "2582"
                    End If
                    CreatePartsWithDimensions("Interior Right Side Stop", strPartNumber, "RightSide", 0.75, 0, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                End If
            End If
        ElseIf strFrameThickness = "1 3/4""" And strScreenMountingLocation = "Frame" Then
            ' With a frame-mounted screen the head and side stops are all profile 2578. The
            ' odd-panel flags and the 2549 rule play no part in this branch.
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
            oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            ' The frame-mounted screen head stop uses profile 2578.
            CreatePartsWithDimensions("Interior Head Stop", "2578", "Head", 0.75, 0, -1.046875, 3.78125, -1.046875, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)

            If Not strDoorSill.Contains("Recessed") Then
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                ' The frame-mounted side stops pass the same dimensions as the regular 0.75 stops
                ' in the other branches: -1.90625, 1.8125, -3.78125 and 1.8125 for a non-recessed
                ' sill.
                CreatePartsWithDimensions("Interior Left Side Stop", "2578", "LeftSide", 0.75, -1.90625, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                CreatePartsWithDimensions("Interior Right Side Stop", "2578", "RightSide", 0.75, -1.90625, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)

                ' The jamb cover goes on the side opposite the retract direction: "Retracts Left"
                ' adds a right cover and "Retracts Right" adds a left cover. Any other Screen
                ' Operation value adds no jamb cover.
                If strScreenOperation = "Single (Retracts Left)" Then
                    oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                    ' The non-recessed jamb cover laps through at the sides and passes -1.125 in
                    ' the second dimension argument. The recessed version further down passes 0,
                    ' laps through at head and sill, and drops the word Side from its part name.
                    CreatePartsWithDimensions("Interior Right Side Jamb Cover", "2477", "RightSide", 0.25, -1.125, -0.8125, -1.4375, -0.8125, "LapSideThrough", "LapSideThrough", "Jamb Cover", oWindow, oAssembly, oCompInstructionList)
                ElseIf strScreenOperation = "Single (Retracts Right)" Then
                    oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                    ' This left cover for a right-retracting screen uses the same dimensions and
                    ' joints as the right cover above. Only the name and side change.
                    CreatePartsWithDimensions("Interior Left Side Jamb Cover", "2477", "LeftSide", 0.25, -1.125, -0.8125, -1.4375, -0.8125, "LapSideThrough", "LapSideThrough", "Jamb Cover", oWindow, oAssembly, oCompInstructionList)
                End If
            Else
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                ' With a recessed sill the frame-mounted side stops pass 0 in the second dimension
                ' argument. Everything else matches the non-recessed calls.
                CreatePartsWithDimensions("Interior Left Side Stop", "2578", "LeftSide", 0.75, 0, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                CreatePartsWithDimensions("Interior Right Side Stop", "2578", "RightSide", 0.75, 0, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)

                If strScreenOperation = "Single (Retracts Left)" Then
                    oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                    CreatePartsWithDimensions("Interior Right Jamb Cover", "2477", "RightSide", 0.25, 0, -0.8125, -1.4375, -0.8125, "LapHeadThrough", "LapSillThrough", "Jamb Cover", oWindow, oAssembly, oCompInstructionList)
                ElseIf strScreenOperation = "Single (Retracts Right)" Then
                    oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                    oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                    CreatePartsWithDimensions("Interior Left Jamb Cover", "2477", "LeftSide", 0.25, 0, -0.8125, -1.4375, -0.8125, "LapHeadThrough", "LapSillThrough", "Jamb Cover", oWindow, oAssembly, oCompInstructionList)
                End If
            End If
        Else
            ' This branch covers every thickness answer other than the exact 1 3/4 inch text,
            ' including an empty answer, and it does not look at the screen mounting location.
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
            oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            ' For thicknesses other than 1 3/4", the head stop is 2589. That profile does not
            ' depend on vintage or panel layout.
            CreatePartsWithDimensions("Interior Head Stop", "2589", "Head", 0.75, 0, -1.0625, 3.78125, -1.0625, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)

            If Not strDoorSill.Contains("Recessed") Then
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                ' In this thickness branch the odd-panel stop is 2530 at 0.625, and the regular
                ' stop is 2589 at 0.75. As above, odd right panels change the left stop and odd
                ' left panels change the right stop.
                If blnOddRightPanels Then
                    CreatePartsWithDimensions("Interior Left Side Stop", "2530", "LeftSide", 0.625, -1.90625, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                Else
                    CreatePartsWithDimensions("Interior Left Side Stop", "2589", "LeftSide", 0.75, -1.90625, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                End If
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                If blnOddLeftPanels Then
                    CreatePartsWithDimensions("Interior Right Side Stop", "2530", "RightSide", 0.625, -1.90625, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                Else
                    CreatePartsWithDimensions("Interior Right Side Stop", "2589", "RightSide", 0.75, -1.90625, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                End If

            Else
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                If blnOddRightPanels Then
                    CreatePartsWithDimensions("Interior Left Side Stop", "2530", "LeftSide", 0.625, 0, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                Else
                    CreatePartsWithDimensions("Interior Left Side Stop", "2589", "LeftSide", 0.75, 0, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                End If
                oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
                oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                If blnOddLeftPanels Then
                    CreatePartsWithDimensions("Interior Right Side Stop", "2530", "RightSide", 0.625, 0, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                Else
                    CreatePartsWithDimensions("Interior Right Side Stop", "2589", "RightSide", 0.75, 0, 1.8125, -3.78125, 1.8125, "LapHeadThrough", "LapSillThrough", "Interior Stop", oWindow, oAssembly, oCompInstructionList)
                End If
            End If
        End If

        'pocket offset extensions jamb down to match pocket
        Dim strKIT_LengthValue As String
        Dim strKIT_SideLengthValue As String
        Dim blnDeepJamb As Boolean

        ' Both length values start empty and are then set on every path through the If below, so
        ' no adapter call receives an empty second argument.
        strKIT_LengthValue = ""
        strKIT_SideLengthValue = ""
        blnDeepJamb = False
        If blnDeepJamb Then
            strKIT_LengthValue = "4675"
            If decJambDepth > 6.5625 And decJambDepth <= 7.0625 Then
                strKIT_LengthValue = "4688"
            End If
            strKIT_SideLengthValue = strKIT_LengthValue
        Else
            ' strKIT_LengthValue is passed as the second argument of the adapter calls. In the
            ' other CreatePartsWithDimensions calls, that position holds values such as "2581" or
            ' "BU701".
            strKIT_LengthValue = "4703"
            strKIT_SideLengthValue = strKIT_LengthValue
            ' Only the side adapters change for a frame-mounted Brio T-Kit or L-Kit, to 4693. The
            ' head adapter keeps the 4703 length value.
            If strScreenMountingLocation = "Frame" And (strPleatedRetractableSlidingScreenType = "Brio T-Kit" Or strPleatedRetractableSlidingScreenType = "Brio L-Kit") Then
                ' For example, a frame-mounted screen with the L-Kit type gives 4693 for the side
                ' adapters and 4703 for the head adapter. A jamb-mounted L-Kit keeps 4703 on all
                ' three adapters.
                strKIT_SideLengthValue = "4693"
            End If
        End If

        'Frame Head Jambs-----------------------------------------------------------------------------------------------------------

        oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
        ' The adapters are built in every configuration: one head adapter here and one per side
        ' below, each with Part Width 1.0625 and the interior species and description.
        oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
        oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
        oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
        oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
        oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
        ' The head adapter passes 1.0625 as its width and in the fourth dimension argument, and 0
        ' in the other three.
        oCompInstructionList.Add(New MultilevelBomInstruction("Part Width", 1.0625))
        ' The head adapter takes strKIT_LengthValue and the sides take strKIT_SideLengthValue, so
        ' the two can differ.
        CreatePartsWithDimensions("Head Jamb Extension Adapter", strKIT_LengthValue, "Head", 1.0625, 0, 0, 1.0625, 0, "LapHeadThrough", "LapSillThrough", "Extension Jamb Adapter", oWindow, oAssembly, oCompInstructionList)
        'Side Jamb Horizontal Kitting
        If Not strDoorSill.Contains("Recessed") Then
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
            oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Width", 1.0625))
            ' Non-recessed side adapters pass -1.5 and -0.8125. Recessed ones pass 0 and -1.0625,
            ' so both the second and fourth dimension arguments change with the sill type.
            CreatePartsWithDimensions("Left Side Extension Adapter", strKIT_SideLengthValue, "LeftSide", 1.0625, -1.5, 1.0625, -0.8125, 1.0625, "LapHeadThrough", "LapSillThrough", "Extension Jamb Adapter", oWindow, oAssembly, oCompInstructionList)
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
            oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Width", 1.0625))
            CreatePartsWithDimensions("Right Side Extension Adapter", strKIT_SideLengthValue, "RightSide", 1.0625, -1.5, 1.0625, -0.8125, 1.0625, "LapHeadThrough", "LapSillThrough", "Extension Jamb Adapter", oWindow, oAssembly, oCompInstructionList)
        Else
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
            oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Width", 1.0625))
            CreatePartsWithDimensions("Left Side Extension Adapter", strKIT_SideLengthValue, "LeftSide", 1.0625, 0, 1.0625, -1.0625, 1.0625, "LapHeadThrough", "LapSillThrough", "Extension Jamb Adapter", oWindow, oAssembly, oCompInstructionList)
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
            oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Width", 1.0625))
            CreatePartsWithDimensions("Right Side Extension Adapter", strKIT_SideLengthValue, "RightSide", 1.0625, 0, 1.0625, -1.0625, 1.0625, "LapHeadThrough", "LapSillThrough", "Extension Jamb Adapter", oWindow, oAssembly, oCompInstructionList)
        End If

        ' With a non-frame screen the head block is always 2583 and carries the exterior species.
        ' With a frame-mounted screen the block depends on the screen type and the exterior
        ' species is "-".
        If strScreenMountingLocation <> "Frame" Then
            ' The non-frame head block passes -1.0625 at both offset positions, where the
            ' frame-mounted blocks below pass -1.046875. Its Color is the interior description,
            ' even though it also carries the exterior species.
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", strExteriorSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
            oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            CreatePartsWithDimensions("Interior Head Block", "2583", "Head", 1.96875, 0, -1.0625, 3.03125, -1.0625, "LapSideThrough", "LapSideThrough", "Head Block", oWindow, oAssembly, oCompInstructionList)
        Else
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
            oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            'Conditional Compnent Numbers for the Retractable Screen Track Cover
            If strPleatedRetractableSlidingScreenType = "Brio T-Kit" Then
                ' A frame-mounted screen whose type is none of these three values gets no head
                ' block.
                CreatePartsWithDimensions("Interior Head Block", "2575", "Head", 1.96875, 0, -1.046875, 3.03125, -1.046875, "LapSideThrough", "LapSideThrough", "Head Block", oWindow, oAssembly, oCompInstructionList)
            ElseIf strPleatedRetractableSlidingScreenType = "Brio L-Kit" Then
                ' The three frame-mounted head block calls differ only in their second argument.
                ' Width, offsets and joints are identical for the T-Kit, L-Kit and ZigZag types.
                CreatePartsWithDimensions("Interior Head Block", "2577", "Head", 1.96875, 0, -1.046875, 3.03125, -1.046875, "LapSideThrough", "LapSideThrough", "Head Block", oWindow, oAssembly, oCompInstructionList)
            ElseIf strPleatedRetractableSlidingScreenType = "Genius ZigZag" Then
                CreatePartsWithDimensions("Interior Head Block", "2569", "Head", 1.96875, 0, -1.046875, 3.03125, -1.046875, "LapSideThrough", "LapSideThrough", "Head Block", oWindow, oAssembly, oCompInstructionList)
            End If
        End If
        ' The head track's instructions start before its colour is settled. Color and Finish Type
        ' are added only after the rules below have run.
        oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
        oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
        ' The head track's colour and finish come first from their own Species-Finish-Color
        ' answers, and the finish rules below then adjust them.
        strTrackColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Head Track Color", True, "")
        strTrackFinishType = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Head Track Finish", True, "")
        ' The track finish is settled in this order. A finish answer containing "Primed" forces
        ' both colour and finish to "EPOXY PRIMER". Any other non-empty finish answer keeps the
        ' head track answers as they are. An empty finish answer falls back to the exterior
        ' extrusion colour and finish read from the assembly instructions.
        If strTrackFinishType.Contains("Primed") Then
            ' For example, a finish answer "Primed Only" sets both colour and finish to "EPOXY
            ' PRIMER", whatever the track colour answer was.
            strTrackColor = "EPOXY PRIMER"
            strTrackFinishType = "EPOXY PRIMER"
        ElseIf strTrackFinishType <> "" Then
            strTrackColor = strTrackColor
            strTrackFinishType = strTrackFinishType
        Else
            strTrackColor = strColorMilenix
            strTrackFinishType = strFinish_Type
            ' The fallback colour loses a trailing " K-Kron2", and a colour containing "Primed"
            ' becomes "EPOXY PRIMER". For example, "Bronze K-Kron2" becomes "Bronze".
            If strTrackColor.EndsWith(" K-Kron2") Then strTrackColor = strTrackColor.Replace(" K-Kron2", "")
            ' This Primed test sits inside the fallback branch. An answered track colour that
            ' contains "Primed" is therefore left as it is, unless the finish answer itself
            ' contains "Primed".
            If strTrackColor.Contains("Primed") Then strTrackColor = "EPOXY PRIMER"
        End If
        ' This runs for every branch, so a " K-Kron2" anywhere in an answered track colour is
        ' removed too, not only at the end.
        If strTrackColor.Contains(" K-Kron2") Then strTrackColor = strTrackColor.Replace(" K-Kron2", "")
        ' An empty finish, or the bare "K-Kron2" finish, is written out as "70% Fluoropolymer".
        ' For example, an empty answer whose fallback finish is "K-Kron2" ends up as "70%
        ' Fluoropolymer".
        If strTrackFinishType = "" Or strTrackFinishType = "K-Kron2" Then strTrackFinishType = "70% Fluoropolymer"
        oCompInstructionList.Add(New MultilevelBomInstruction("Color", strTrackColor))
        oCompInstructionList.Add(New MultilevelBomInstruction("Finish Type", strTrackFinishType))
        oCompInstructionList.Add(New MultilevelBomInstruction("Milenix Color Code", strColor))
        oCompInstructionList.Add(New MultilevelBomInstruction("Color Abbreviation", strColorAbbrev))
        strFloatingPanels = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Floating Panels", True, "")
        strOneWide = CC_IsOneWide(CType(oWindow, Window))
        ' The rounding group is attached only when the unit has stationary panels, is one wide, or
        ' has floating panels. It is added just before the head track call, so it goes with the
        ' head track.
        If strStationaryPanels = "Yes" Or strOneWide Or strFloatingPanels = "Yes" Then
            oCompInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", 6))
        End If
        ' The head track is an aluminium extrusion and takes the track colour and finish worked
        ' out above. It still takes the colour code and abbreviation from the exterior extrusion
        ' codes.
        CreatePartsWithDimensions("Head Track", "BU705", "Head", 1.96875, 0, -1.0625, 3.03125, -1.0625, "LapSideThrough", "LapSideThrough", "Head Track", oWindow, oAssembly, oCompInstructionList)

        ' Frame-mounted screens get head and side track covers chosen by screen type. A type not
        ' listed adds no cover.
        If strScreenMountingLocation = "Frame" Then
            ' The head, left and right covers each get their own instruction block, and each is
            ' chosen by the same screen type test, so an unrecognised type adds none of the three
            ' covers.
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
            oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            'Conditional Compnent Numbers for the Retractable Screen Track Cover	
            If strPleatedRetractableSlidingScreenType = "Brio T-Kit" Or strPleatedRetractableSlidingScreenType = "Brio L-Kit" Then
                If blnDeepJamb Then
                    CreatePartsWithDimensions("Screen Track Cover Head-Frame Mounted Screen", "2592", "Head", 2.71875, 0, -1.0625, 3.78125, -1.0625, "LapSideThrough", "LapSideThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                Else
                    ' Outside the deep-jamb case, the Brio head cover offsets are -0.3125 with
                    ' -1.0625 in the fourth dimension argument.
                    CreatePartsWithDimensions("Screen Track Cover Head-Frame Mounted Screen", "2592", "Head", 2.71875, 0, -0.3125, -1.0625, -0.3125, "LapSideThrough", "LapSideThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                End If
            ElseIf strPleatedRetractableSlidingScreenType = "Genius ZigZag" Then
                ' The ZigZag head cover 2567 passes -1.0625 at both offset positions and 3.78125
                ' in the fourth dimension argument, the same values as the interior head stops.
                CreatePartsWithDimensions("Screen Track Cover Head-Frame Mounted Screen", "2567", "Head", 2.71875, 0, -1.0625, 3.78125, -1.0625, "LapSideThrough", "LapSideThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
            End If

            oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
            oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            'Conditional Compnent Numbers for the Retractable Screen Track Cover
            If strPleatedRetractableSlidingScreenType = "Brio T-Kit" Or strPleatedRetractableSlidingScreenType = "Brio L-Kit" Then
                If blnDeepJamb Then
                    CreatePartsWithDimensions("Screen Track Cover Left Side-Frame Mounted Screen", "2593", "LeftSide", 0.984375, -2.546875, 2.046875, -2.546875, 2.046875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                Else
                    If Not strDoorSill.Contains("Recessed") Then
                        ' For a non-recessed sill, the Brio side covers here pass -2.4375 in the
                        ' second dimension argument, and 0 for a recessed sill.
                        CreatePartsWithDimensions("Screen Track Cover Left Side-Frame Mounted Screen", "2593", "LeftSide", 1.75, -2.4375, -0.3125, -3.78125, -0.3125, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                    Else
                        CreatePartsWithDimensions("Screen Track Cover Left Side-Frame Mounted Screen", "2593", "LeftSide", 1.75, 0, -0.3125, -3.78125, -0.3125, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                    End If
                End If
            ElseIf strPleatedRetractableSlidingScreenType = "Genius ZigZag" Then
                ' ZigZag side covers use a width of 0.984375, 2.046875 at both offset positions
                ' and -3.78125 in the fourth dimension argument. Only the second argument changes
                ' with the sill.
                If Not strDoorSill.Contains("Recessed") Then
                    CreatePartsWithDimensions("Screen Track Cover Left Side-Frame Mounted Screen", "2566", "LeftSide", 0.984375, -2.4375, 2.046875, -3.78125, 2.046875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                Else
                    CreatePartsWithDimensions("Screen Track Cover Left Side-Frame Mounted Screen", "2566", "LeftSide", 0.984375, 0, 2.046875, -3.78125, 2.046875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                End If
            End If
            ' The right-side cover repeats the left-side choice exactly, for each screen type and
            ' sill. Only the part name and side argument differ.
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
            oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            'Conditional Compnent Numbers for the Retractable Screen Track Cover
            If strPleatedRetractableSlidingScreenType = "Brio T-Kit" Or strPleatedRetractableSlidingScreenType = "Brio L-Kit" Then
                If blnDeepJamb Then
                    CreatePartsWithDimensions("Screen Track Cover Right Side-Frame Mounted Screen", "2593", "RightSide", 0.984375, -2.546875, 2.046875, -2.546875, 2.046875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                Else
                    If Not strDoorSill.Contains("Recessed") Then
                        CreatePartsWithDimensions("Screen Track Cover Right Side-Frame Mounted Screen", "2593", "RightSide", 1.75, -2.4375, -0.3125, -3.78125, -0.3125, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                    Else
                        CreatePartsWithDimensions("Screen Track Cover Right Side-Frame Mounted Screen", "2593", "RightSide", 1.75, 0, -0.3125, -3.78125, -0.3125, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                    End If
                End If
            ElseIf strPleatedRetractableSlidingScreenType = "Genius ZigZag" Then
                If Not strDoorSill.Contains("Recessed") Then
                    CreatePartsWithDimensions("Screen Track Cover Right Side-Frame Mounted Screen", "2566", "RightSide", 0.984375, -2.4375, 2.046875, -3.78125, 2.046875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                Else
                    CreatePartsWithDimensions("Screen Track Cover Right Side-Frame Mounted Screen", "2566", "RightSide", 0.984375, 0, 2.046875, -3.78125, 2.046875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                End If
            End If
        ElseIf strScreen.Contains("No Screen") = False And strScreen <> "" Then
            ' This branch is reached only for a location other than "Frame". If strScreen is empty
            ' or contains "No Screen", neither branch runs, and no screen track cover is added.
            strScreenDescription = "Jamb Mounted Screen"
            ' Only the exact location "Extension Jamb with Pocket" gives the pocket description.
            ' That description is what routes the head cover to the pocket-offset dimensions
            ' below.
            If strScreenMountingLocation = "Extension Jamb with Pocket" Then
                strScreenDescription = "Jamb Mounted Screen w/Pocket"
            End If
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
            oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            'Conditional Compnent Numbers for the Retractable Screen Track Cover
            If strScreenDescription <> "Jamb Mounted Screen w/Pocket" Then
                ' Without a pocket the head covers use fixed offsets: -0.6875 at both ends for all
                ' three screen types.
                If strPleatedRetractableSlidingScreenType = "Brio T-Kit" Then
                    ' Part names are built by appending the description, for example "Screen Track
                    ' Cover Head-Jamb Mounted Screen". The T-Kit head cover has a width of 2.3125,
                    ' against 1.96875 for the others, and passes -0.6875 instead of 3.03125 in the
                    ' fourth dimension argument.
                    CreatePartsWithDimensions("Screen Track Cover Head-" & strScreenDescription, "2560", "Head", 2.3125, 0, -0.6875, -0.6875, -0.6875, "LapSideThrough", "LapSideThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                ElseIf strPleatedRetractableSlidingScreenType = "Brio L-Kit" Then
                    CreatePartsWithDimensions("Screen Track Cover Head-" & strScreenDescription, "2587", "Head", 1.96875, 0, -0.6875, 3.03125, -0.6875, "LapSideThrough", "LapSideThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                ElseIf strPleatedRetractableSlidingScreenType = "Genius ZigZag" Then
                    CreatePartsWithDimensions("Screen Track Cover Head-" & strScreenDescription, "2572", "Head", 1.96875, 0, -0.6875, 3.03125, -0.6875, "LapSideThrough", "LapSideThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                End If
            Else
                If strPleatedRetractableSlidingScreenType = "Brio T-Kit" Then
                    ' Pocket covers add the pocket offsets to the base offsets. For example, a
                    ' left offset of 0.5 gives 0.5 + -0.6875 = -0.1875 for the T-Kit, and 0.5 -
                    ' 2.40625 = -1.90625 for the L-Kit and ZigZag.
                    CreatePartsWithDimensions("Screen Track Cover Head-" & strScreenDescription, "2560", "Head", 2.3125, 0, decLeftPocketOffset + -0.6875, -0.6875, decRightPocketOffset + -0.6875, "LapSideThrough", "LapSideThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                ElseIf strPleatedRetractableSlidingScreenType = "Brio L-Kit" Then
                    ' The L-Kit and ZigZag pocket covers subtract 2.40625 from each pocket offset,
                    ' while the T-Kit adds -0.6875. With both offsets at 0, the L-Kit ends are
                    ' therefore -2.40625 and the T-Kit ends -0.6875.
                    CreatePartsWithDimensions("Screen Track Cover Head-" & strScreenDescription, "2587", "Head", 1.96875, 0, decLeftPocketOffset - 2.40625, 3.03125, decRightPocketOffset - 2.40625, "LapSideThrough", "LapSideThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                ElseIf strPleatedRetractableSlidingScreenType = "Genius ZigZag" Then
                    CreatePartsWithDimensions("Screen Track Cover Head-" & strScreenDescription, "2572", "Head", 1.96875, 0, decLeftPocketOffset - 2.40625, 3.03125, decRightPocketOffset - 2.40625, "LapSideThrough", "LapSideThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                End If
            End If


            ' Jamb-mounted side covers are chosen by screen type again, and an unrecognised type
            ' adds neither side cover.
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
            oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            'Conditional Compnent Numbers for the Retractable Screen Track Cover	
            If strPleatedRetractableSlidingScreenType = "Brio T-Kit" Then
                If Not strDoorSill.Contains("Recessed") Then
                    ' T-Kit side covers for a jamb-mounted screen use profile 2596 at 1.125, with
                    ' -3 in the fourth dimension argument.
                    CreatePartsWithDimensions("Screen Track Cover Left Side-" & strScreenDescription, "2596", "LeftSide", 1.125, -2.4375, -0.6875, -3, -0.6875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                Else
                    CreatePartsWithDimensions("Screen Track Cover Left Side-" & strScreenDescription, "2596", "LeftSide", 1.125, 0, -0.6875, -3, -0.6875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                End If
            ElseIf strPleatedRetractableSlidingScreenType = "Brio L-Kit" Then
                ' The L-Kit side covers use the same dimensions whether or not the sill is
                ' recessed. T-Kit and ZigZag side covers switch the second dimension argument to 0
                ' for a recessed sill.
                CreatePartsWithDimensions("Screen Track Cover Left Side-" & strScreenDescription, "2596", "LeftSide", 0.984375, -2.546875, 2.046875, -2.546875, 2.046875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
            ElseIf strPleatedRetractableSlidingScreenType = "Genius ZigZag" Then
                If Not strDoorSill.Contains("Recessed") Then
                    ' ZigZag side covers use profile 2572 for a jamb-mounted screen, where a
                    ' frame-mounted screen uses 2566. The fourth dimension argument is -2 here
                    ' rather than -3.78125.
                    CreatePartsWithDimensions("Screen Track Cover Left Side-" & strScreenDescription, "2572", "LeftSide", 0.984375, -2.4375, 2.046875, -2, 2.046875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                Else
                    CreatePartsWithDimensions("Screen Track Cover Left Side-" & strScreenDescription, "2572", "LeftSide", 0.984375, 0, 2.046875, -2, 2.046875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                End If
            End If
            ' The right-side covers repeat the left-side choice for each screen type and sill,
            ' changing only the part name and the side argument.
            oCompInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Frame Species", strFrameSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Interior Species", strInteriorSpeciesMilenix))
            oCompInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oCompInstructionList.Add(New MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
            oCompInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
            'Conditional Compnent Numbers for the Retractable Screen Track Cover
            If strPleatedRetractableSlidingScreenType = "Brio T-Kit" Then
                If Not strDoorSill.Contains("Recessed") Then
                    CreatePartsWithDimensions("Screen Track Cover Right Side-" & strScreenDescription, "2596", "RightSide", 1.125, -2.4375, -0.6875, -3, -0.6875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                Else
                    CreatePartsWithDimensions("Screen Track Cover Right Side-" & strScreenDescription, "2596", "RightSide", 1.125, 0, -0.6875, -3, -0.6875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                End If
            ElseIf strPleatedRetractableSlidingScreenType = "Brio L-Kit" Then
                CreatePartsWithDimensions("Screen Track Cover Right Side-" & strScreenDescription, "2596", "RightSide", 0.984375, -2.546875, 2.046875, -2.546875, 2.046875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
            ElseIf strPleatedRetractableSlidingScreenType = "Genius ZigZag" Then
                If Not strDoorSill.Contains("Recessed") Then
                    CreatePartsWithDimensions("Screen Track Cover Right Side-" & strScreenDescription, "2572", "RightSide", 0.984375, -2.4375, 2.046875, -2, 2.046875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                Else
                    CreatePartsWithDimensions("Screen Track Cover Right Side-" & strScreenDescription, "2572", "RightSide", 0.984375, 0, 2.046875, -2, 2.046875, "LapHeadThrough", "LapSillThrough", "Screen Track Cover", oWindow, oAssembly, oCompInstructionList)
                End If
            End If
        End If
        'SCJ Horizontals-------------------------------------------------------------------------------------------------------------
        For Each oPart In oAssembly.Parts
            ' Only parts created above without a Cut Length are measured. Settings are built from
            ' the assembly and part, measured against FrameSegments, rotated and then written
            ' back, and each step consumes the previous result. The weatherstrip and filler parts
            ' are created after this loop with their own Cut Length, so they never pass through
            ' it.
            If oPart.Instructions("Cut Length") Is Nothing Then
                ' Call my routine to measure and add the segments and segment instructions.
                aTubeAndLengths = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(FrameSegments, WoodGetFrameCompSettings(oAssembly, oPart))

                'Flip cut lengths for sides of rectangles
                aTubeAndLengths = CSSharedFunctions.RotateCompSegments(aTubeAndLengths)

                'Add geo length,height,orientation to the part
                WoodPopulateGeoBomInstructionValues(oWindow, oAssembly, oPart, aTubeAndLengths)

                ' test for missing part class
                varTubeSpecialInstructions = ""
                If ((oPart.Instructions("Part Class") Is Nothing) = False) Then
                    varTubeSpecialInstructions = oPart.Instructions("Part Class").Value
                End If
            End If
        Next

        ' The segments are treated as a closed ring. Previous and next wrap around, so the first
        ' segment's previous is the last one and the last segment's next is the first. With a
        ' single segment both point to itself. An empty array skips the loop.
        For k = 0 To FrameSegments.Length - 1
            ' Segments are walked by index so that each one's neighbours can be found. The
            ' orientations of the previous and next segments are read for every segment.
            oCurrSeg = FrameSegments(k)
            ' The orientation text from the segment drives both the part orientation label and
            ' which parts are created for the segment.
            strOrientationCurr_sash = oCurrSeg.Orientation.ToString
            ' For example, with four segments, k = 0 gives i = 3 and j = 1, and k = 3 gives i = 2
            ' and j = 0.
            i = k - 1
            If i < 0 Then i = FrameSegments.Length - 1
            oPrevSeg = FrameSegments(i)
            strOrientationPrev_sash = oPrevSeg.Orientation.ToString
            j = k + 1
            If j > FrameSegments.Length - 1 Then j = 0
            oNextSeg = FrameSegments(j)
            strOrientationNext_sash = oNextSeg.Orientation.ToString


            ' The label is cleared on each pass, so it never carries over from the previous
            ' segment.
            strPartOrientation = ""
            ' Head and Sill are labelled Horizontal and the two sides Vertical. Any other
            ' orientation leaves the label empty.
            Select Case strOrientationCurr_sash
                Case "Head", "Sill"
                    strPartOrientation = "Horizontal"
                Case "LeftSide", "RightSide"
                    strPartOrientation = "Vertical"
            End Select
            ' A new list is created for each segment, so instructions written for one segment do
            ' not reach the parts of the next one.
            oInstructionList = New CommonLibrary.MultilevelBomInstructionList

            strSearchCriteria_sash = ""
            strDescription_sash = ""
            ' The weatherstrip colour is read once per segment. The same answer is used for every
            ' head and side weatherstrip.
            strWSColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Weatherstrip Color", True, "")
            ' Both working values are reset to 0 for each segment. A segment whose orientation
            ' adds no part leaves them at 0.
            intVertOnHead = 0
            intHorOnRightSide = 0

            ' Only Head, LeftSide, RightSide and Sill add parts. A segment with any other
            ' orientation gets nothing.
            Select Case strOrientationCurr_sash
                Case "Head" 'Temporary Change until Horizontal Bubble is resolved

                    ' A head segment adds, in this order, the frame weatherstrip, the head track
                    ' weatherstrip and, when the filler rule holds, an interior filler cover. A
                    ' frame with more than one Head segment gets this set once per segment.
                    strSearchCriteria_sash = "Frame Weatherstrip"
                    strPartNumber = "B5054"
                    intHorOnRightSide = 1
                    ' The head weatherstrip is cut 2.125 shorter than the unit width. For example,
                    ' a width of 120 gives 117.875.
                    intVertOnHead = oWindow.Width - 2.125
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", strWSColor))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", intVertOnHead))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Profile", strPartNumber))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Part Orientation", strPartOrientation))
                    ' The weatherstrip colour goes into the description here. The side
                    ' weatherstrip description below is built without it.
                    strDescription_sash = BOM_CreatePartDescription(strSearchCriteria_sash, "", strWSColor, strOrientationCurr_sash, False)
                    CreatePartByLookup(oAssembly, "Vinyl Component", strPartNumber, strPartNumber, strDescription_sash, 1, "", strSearchCriteria_sash, strSequenceCode, oInstructionList, Nothing)

                    'Head Track Weatherstrip
                    strPartNumber = "B5188"
                    strSearchCriteria_sash = "Head Track Weatherstrip"
                    ' The head track weatherstrip uses the same width - 2.125 length. It is
                    ' written as both the cut length and the part length.
                    intVertOnHead = oWindow.Width - 2.125
                    decPartLength = intVertOnHead
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Profile", strPartNumber))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", intVertOnHead))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Part Length", decPartLength))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Part Orientation", strPartOrientation))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                    ' The head track weatherstrip description is built with no colour, unlike the
                    ' frame weatherstrip description above.
                    strDescription_sash = BOM_CreatePartDescription(strSearchCriteria_sash, "", "", strOrientationCurr_sash, False)
                    ' This lookup passes "5145960" as its second identifier, where every other
                    ' lookup here repeats the part number.
                    CreatePartByLookup(oAssembly, "Weatherstrip", strPartNumber, "5145960", strDescription_sash, 1, "", strSearchCriteria_sash, strSequenceCode, oInstructionList, Nothing)
                    ' The interior filler covers are added only when the vintage is not exactly
                    ' "Pre-#719", the unit is one wide, and Stationary Panels is "Yes". This is
                    ' the same rule that picks the 2549 stops.
                    If strVintage <> "Pre-#719" Then

                        If strOneWideUnit AndAlso strStationaryPanels = "Yes" Then
                            strSearchCriteria_sash = "Interior Filler Cover"
                            strPartNumber = "2797"
                            intHorOnRightSide = 1
                            ' The head filler cover is cut to the width less 3.625. For example, a
                            ' width of 120 gives 116.375. The sill cover below uses the same rule.
                            intVertOnHead = oWindow.Width - 3.625
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", intVertOnHead))
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Profile", strPartNumber))
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Part Orientation", strPartOrientation))
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Species", strInteriorSpeciesMilenix))
                            ' The filler cover description is built from the interior species code
                            ' and the interior description, together with the segment's
                            ' orientation text.
                            strDescription_sash = BOM_CreatePartDescription(strSearchCriteria_sash, strInteriorSpeciesMilenix, strInteriorSpeciesDescription, strOrientationCurr_sash, False)
                            ' The filler cover is created as a Wood Part and carries the interior
                            ' species and interior colour description, unlike the vinyl
                            ' weatherstrip before it.
                            CreatePartByLookup(oAssembly, "Wood Part", strPartNumber, strPartNumber, strDescription_sash, 1, "", strSearchCriteria_sash, strSequenceCode, oInstructionList, Nothing)
                        End If
                    End If
                ' Each side segment adds one strip and, when the filler rule holds, one filler
                ' cover. The B5610/B5054 choice uses the same test as the filler cover, so the
                ' stationary panel filler and the side filler covers are always added together.
                Case "LeftSide", "RightSide"
                    ' Under the same stationary, one-wide, non-"Pre-#719" rule, the sides get the
                    ' B5610 stationary panel filler instead of the B5054 frame weatherstrip.
                    If strVintage <> "Pre-#719" AndAlso strOneWideUnit AndAlso strStationaryPanels = "Yes" Then
                        strSearchCriteria_sash = "Stationary Panel Filler"
                        strPartNumber = "B5610"
                    Else
                        strSearchCriteria_sash = "Frame Weatherstrip"
                        strPartNumber = "B5054"
                    End If


                    ' Side strips are cut 6.03125 shorter than the unit height. For example, a
                    ' height of 96 gives 89.96875.
                    intVertOnHead = oWindow.Height - 6.03125
                    ' Both side strip types, the frame weatherstrip and the stationary panel
                    ' filler, take the weatherstrip colour answer as their Color.
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", strWSColor))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", intVertOnHead))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Profile", strPartNumber))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Part Orientation", strPartOrientation))
                    strDescription_sash = BOM_CreatePartDescription(strSearchCriteria_sash, "", "", strOrientationCurr_sash, False)
                    ' The side strip is created once for each side segment, so a frame with a left
                    ' and a right side gets two.
                    CreatePartByLookup(oAssembly, "Vinyl Component", strPartNumber, strPartNumber, strDescription_sash, 1, "", strSearchCriteria_sash, strSequenceCode, oInstructionList, Nothing)
                    If strVintage <> "Pre-#719" Then
                        If strOneWideUnit AndAlso strStationaryPanels = "Yes" Then
                            strSearchCriteria_sash = "Interior Filler Cover"
                            strPartNumber = "2797"
                            intHorOnRightSide = 1
                            ' The side filler cover is 6.203125 shorter than the height, so it is
                            ' slightly shorter than the strip beside it. A height of 96 gives
                            ' 89.796875.
                            intVertOnHead = oWindow.Height - 6.203125
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", intVertOnHead))
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Profile", strPartNumber))
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Part Orientation", strPartOrientation))
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Species", strInteriorSpeciesMilenix))
                            strDescription_sash = BOM_CreatePartDescription(strSearchCriteria_sash, strInteriorSpeciesMilenix, strInteriorSpeciesDescription, strOrientationCurr_sash, False)
                            CreatePartByLookup(oAssembly, "Wood Part", strPartNumber, strPartNumber, strDescription_sash, 1, "", strSearchCriteria_sash, strSequenceCode, oInstructionList, Nothing)
                        End If
                    End If
                ' The sill gets no weatherstrip here, only the interior filler cover, under the
                ' same condition as the head and sides.
                Case "Sill" 'Temporary Addition until Head Bubble is corrected
                    If strVintage <> "Pre-#719" Then
                        If strOneWideUnit AndAlso strStationaryPanels = "Yes" Then
                            strSearchCriteria_sash = "Interior Filler Cover"
                            strPartNumber = "2797"
                            intHorOnRightSide = 1
                            intVertOnHead = oWindow.Width - 3.625
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", strInteriorSpeciesDescription))
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", intVertOnHead))
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Profile", strPartNumber))
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Part Orientation", strPartOrientation))
                            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Species", strInteriorSpeciesMilenix))
                            strDescription_sash = BOM_CreatePartDescription(strSearchCriteria_sash, strInteriorSpeciesMilenix, strInteriorSpeciesDescription, strOrientationCurr_sash, False)
                            ' The sill filler cover is created the same way as the head's, as a
                            ' Wood Part with the interior species and interior description.
                            CreatePartByLookup(oAssembly, "Wood Part", strPartNumber, strPartNumber, strDescription_sash, 1, "", strSearchCriteria_sash, strSequenceCode, oInstructionList, Nothing)
                        End If
                    End If
            End Select
        Next k
    End Sub

End Class
