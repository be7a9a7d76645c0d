' Builds the sill section of a folding door's bill of materials by adding profile, wood, vinyl and
' hardware parts to a sill assembly. One long routine does the work: it reads the door's option
' answers, picks weep-sill extrusions, thresholds and screen-track trims from frame thickness,
' screen mounting location and screen interlock type, and then widens the nosing for extended
' horns. It then fills in geometry for each new part that has no cut length yet, using the frame
' segments. Last, it adds either recessed-sill channels sized to stock lengths or a sill
' weatherstrip with end plugs and caps. Every part is attached to the given assembly through the
' shared part-creation helpers of the partial class.
Imports System.Math
Imports ZALDETIA.Shared.COMShared
Imports ZALDETIA.Shared.SharedFunctions
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.SharedLibrary
Imports WeltaRia.FolderExtensions

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "Folding Door Sill: This assembly is used to create all the parts for a frame Sill assembly."

    ''' <summary>
    ''' Adds sill parts to oAssembly for oWindow; FrameSegments is only used to work out geometry
    ''' for parts that arrive without a cut length, so it must describe the same frame the assembly
    ''' belongs to.
    ''' </summary>
    Private Sub CreateBOMParts_FoldingDoorSill(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal FrameSegments As CompSegment())

        ' The window's parent common object; its wrapping question groups are scanned further
        ' down.
        Dim oVSACom As VSACommon = oWindow.ParentCommon
        Dim _isUltraSeries As Boolean = (oWindow.SeriesName.ToString = "Ultra Series")

        ' Sill type, sill colour and jamb depth are read from the parent wrapping's
        ' Casing-Jambs-Trim group, while thickness, screen and weatherstrip answers come from the
        ' window itself; with these arguments each call returns a backend value string, and a
        ' blank answer is what the empty-string checks below test for.
        Dim DoorSillType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
        Dim DoorSillColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill Color", True, "")
        ' The sill colour answer is split into a colour and a finish type by two helpers, and
        ' every aluminium extrusion below that follows the chosen sill colour is tagged with both
        ' values.
        Dim DoorSillColor_Color As String = GetDoorSillColor_Color(DoorSillColor)
        Dim DoorSillColor_FinishType As String = GetDoorSillColor_FinishType(DoorSillColor)
        Dim FrameHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        Dim Operation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")
        Dim FrameThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True, "")
        Dim JambDepth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
        Dim ScreenType_FoldingDoor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")
        Dim ScreenMountingLocation_FD As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Mounting Location", True, "")

        Dim oSill As MultilevelBomInstructionList
        Dim ReturnLeg_SillArrange As Single = 0.0#
        Dim WeatherstripColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Weatherstrip Color", True, "")
        ' Product sequence code, passed unchanged to every CreatePartByLookup call at the end of
        ' the routine.
        Dim ProductSequenceCode As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)
        ' Extended-horn answers later widen the nosing and nosing cap on both sides.
        Dim ExtendedHorns_FD As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Extended Horns", True, "")
        Dim CustomExtendedHornsSize_FD As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Custom Extended Horns Size", True, "")
        Dim part710 As Single = 0
        Dim part711 As Single = 0
        ' Screen interlock type; the values "Brio T-Kit", "Brio L-Kit" and "Genius ZigZag" choose
        ' between different part numbers for the screen track parts.
        Dim InterLockSystem_Screen As String = CSSharedFunctions.CustomString("ReturnPleatedRetractableSlidingScreenType", oWindow.ParentCommon, oWindow)
        ' One instruction list is shared by all weep-sill parts below; each part's instructions
        ' are added to it just before its CreatePartsWithDimensions call.
        Dim oInstructionList As New MultilevelBomInstructionList
        Dim FourSegments As String
        Dim FrameSillSpecies As String
        Dim InteriorSpecies As String
        Dim ExteriorSpecies As String
        Dim color2 As String

        ' Species fall back to Pine when the assembly has no matching instruction.
        FrameSillSpecies = "Pine"
        InteriorSpecies = "Pine"
        ExteriorSpecies = "Pine"
        If oAssembly.Instructions.Item("Frame Species") IsNot Nothing Then FrameSillSpecies = oAssembly.Instructions.Item("Frame Species").Value
        If oAssembly.Instructions.Item("Interior Species") IsNot Nothing Then InteriorSpecies = oAssembly.Instructions.Item("Interior Species").Value
        If oAssembly.Instructions.Item("Exterior Species") IsNot Nothing Then ExteriorSpecies = oAssembly.Instructions.Item("Exterior Species").Value
        ' Interior colour/finish description of the frame, used as the Color instruction on every
        ' wood part below.
        color2 = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).ColorFinish
        ' Interior species mapped for threshold and trim parts: any value containing "Fir" or
        ' "Pine", or exactly "Oak", becomes "Oak", and any other value is kept. For example
        ' "Douglas Fir" gives "Oak" and "Maple" stays "Maple"; the result is also appended to
        ' several part names.
        FourSegments = InteriorSpecies
        If (FourSegments.Contains("Fir") Or FourSegments.Contains("Pine") Or FourSegments = "Oak") Then FourSegments = "Oak" Else FourSegments = InteriorSpecies
        ' Left and right pocket offsets, added to the left and right offset arguments of the
        ' extension-jamb screen parts.
        Dim part330 As Single = CSSharedFunctions.CustomValue("ReturnFDLeftPocketOffset", oWindow.ParentCommon, oWindow)
        Dim part350 As Single = CSSharedFunctions.CustomValue("ReturnFDRightPocketOffset", oWindow.ParentCommon, oWindow)
        ' Typical extension-jamb thickness from the wrapping bill-of-materials class. It is
        ' subtracted from the pocket offsets for the Genius ZigZag sill support and for both
        ' build-up trims.
        Dim ValueX4 As Single = CSng(oWindow.LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "WoodAddExtensionJambParts_GetXJBInfo_TypicalThicknesss"))

        Dim it As OffsetSettings
        Dim offst As Single
        Dim rightextn As Single
        Dim WidthOpm As Single
        Dim toperase As Single
        Dim sillparams As QuestionGroup
        Dim sillquestion As Question
        Dim FoldPart As MultilevelBomPart
        Dim SegmentTypes As CompSegment()
        Dim Framecategory As String
        Dim oExtendedInstructlist As MultilevelBomInstructionList
        Dim nump7 As Single
        Dim part720 As Single
        Dim SillLength As String
        Dim part700 As Single
        Dim part701 As Single
        Dim color1 As String

        ' Sill type and jamb depth are written onto the assembly before any branching, so they are
        ' recorded whatever the product type or sill type.
        AddNewAssembyInstruction(oAssembly, "Door Sill", DoorSillType)
        AddNewAssembyInstruction(oAssembly, "Jamb Depth", JambDepth)

        ' The weep-sill parts are added only for folding doors; the geometry pass and the recessed
        ' or weatherstrip section further down run for any product type.
        If oWindow.BaseProductType = ProductTypes.FoldingDoor Then

            ' Only "Weep Sill" adds parts here; any other sill type skips straight to the geometry
            ' pass.
            Select Case DoorSillType

                ' The four aluminium and vinyl pieces below are added for every weep sill,
                ' whatever the thickness or screen choice. In each CreatePartsWithDimensions call
                ' the two sizes come after the part code and assembly name, followed by the left
                ' value, a zero and the right value.
                Case "Weep Sill"
                    'Weep Sill Cover 0.71875 x 1.453125
                    oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                    oInstructionList.Add(New MultilevelBomInstruction("Color", DoorSillColor_Color))
                    oInstructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
                    CreatePartsWithDimensions("Weep Sill Cover", "BU702", "Sill", 0.71875, 1.453125, -1.0625, 0, -1.0625, "LapSideThrough", "LapSideThrough", "Weep Sill Cover", oWindow, oAssembly, oInstructionList)

                    'Weep Sill Nosing Bumper 1.890625x1.890625
                    oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                    oInstructionList.Add(New MultilevelBomInstruction("Color", DoorSillColor_Color))
                    oInstructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
                    CreatePartsWithDimensions("Weep Sill Bumper", "BU703", "Sill", 1.890625, 1.890625, -1.0625, 0, -1.0625, "LapSideThrough", "LapSideThrough", "Weep Sill Bumper", oWindow, oAssembly, oInstructionList)

                    'Weep Sill Base 1.21875x1.21875
                    oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                    ' The sill base is always clear anodized and does not follow the chosen sill
                    ' colour.
                    oInstructionList.Add(New MultilevelBomInstruction("Color", "Clear Anodized"))
                    oInstructionList.Add(New MultilevelBomInstruction("Finish Type", "Anodized"))
                    CreatePartsWithDimensions("Weep Sill Base", "B1095", "Sill", 1.21875, 1.21875, -0.6875, 0, -0.6875, "LapSideThrough", "LapSideThrough", "Weep Sill Base", oWindow, oAssembly, oInstructionList)

                    'U-Channel Weep Insert
                    oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Vinyl Component"))
                    ' Vinyl parts get no colour or finish instructions.
                    CreatePartsWithDimensions("U-Channel Weep Insert", "B5612", "Sill", 1.40625, 1.09375, -1.34375, 0, -1.34375, "LapSideThrough", "LapSideThrough", "U-Channel Weep Insert", oWindow, oAssembly, oInstructionList)
                    'Sill Weatherstrip Extender 1.890625x0.4375 
                    If FrameThickness <> "2 1/4""" Then
                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Vinyl Component"))
                        CreatePartsWithDimensions("Sill Weatherstrip Extender", "B5613", "Sill", 1.890625, 0.4375, -1.0625, 0, -1.0625, "LapSideThrough", "LapSideThrough", "Sill Weatherstrip Extender", oWindow, oAssembly, oInstructionList)
                    End If

                    ' Threshold parts depend on frame thickness and screen mounting. A 1 3/4"
                    ' frame with a screen mounted anywhere but the frame gets a hidden pine base
                    ' and a threshold with -1.0625 ends. If the thickness matches neither 1 3/4"
                    ' nor 2 1/4", no threshold is added.
                    If FrameThickness = "1 3/4""" And ScreenMountingLocation_FD <> "Frame" Then

                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                        oInstructionList.Add(New MultilevelBomInstruction("Frame Species", FrameSillSpecies))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Species", "Pine"))
                        oInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                        ' The pine base is flagged as non-visible, and its interior species is
                        ' fixed to Pine rather than the mapped species.
                        oInstructionList.Add(New MultilevelBomInstruction("Non-Visible Part", "True"))
                        CreatePartsWithDimensions("Weep Sill Threshold Base Pine", "2584", "Sill", 1.375, 1.375, 0.0, 0, 0, "LapSillThrough", "LapHeadThrough", "Weep Sill Threshold Base Pine", oWindow, oAssembly, oInstructionList)


                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                        oInstructionList.Add(New MultilevelBomInstruction("Frame Species", FrameSillSpecies))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Species", FourSegments))
                        oInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", color2))
                        ' The mapped species is part of the name, so an interior of "Pine" gives
                        ' "Weep Sill Threshold 1 3/4" Oak".
                        CreatePartsWithDimensions("Weep Sill Threshold 1 3/4"" " & FourSegments, "2597", "Sill", 0.875, 2.25, -1.0625, 0, -1.0625, "LapSideThrough", "LapSideThrough",
                                                  "Weep Sill Threshold " & FourSegments, oWindow, oAssembly, oInstructionList)

                    ElseIf FrameThickness = "1 3/4""" And ScreenMountingLocation_FD = "Frame" Then
                        'Weep Sill - frame mounted  1.375x1.375
                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                        oInstructionList.Add(New MultilevelBomInstruction("Frame Species", FrameSillSpecies))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Species", FourSegments))
                        oInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", color2))
                        ' Frame-mounted screens on a 1 3/4" frame use their own base and threshold
                        ' part numbers. The threshold ends are -1.8125 here instead of -1.0625.
                        CreatePartsWithDimensions("Weep Sill Threshold Base-Frame Mounted Screen " & FourSegments, "2576", "Sill", 1.375, 1.375, 0.0, 0, 0, "LapSillThrough", "LapHeadThrough",
                                                  "Weep Sill Threshold Base " & FourSegments, oWindow, oAssembly, oInstructionList)

                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                        oInstructionList.Add(New MultilevelBomInstruction("Frame Species", FrameSillSpecies))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Species", FourSegments))
                        oInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", color2))

                        CreatePartsWithDimensions("Weep Sill Threshold-Frame Mounted Screen " & FourSegments, "2591", "Sill", 0.875, 2.25, -1.8125, 0, -1.8125, "LapSideThrough", "LapSideThrough",
                                                  "Weep Sill Threshold " & FourSegments, oWindow, oAssembly, oInstructionList)
                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                        oInstructionList.Add(New MultilevelBomInstruction("Frame Species", FrameSillSpecies))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Species", FourSegments))
                        oInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", color2))
                        ' The frame-mounted track cover part number depends on the interlock kit;
                        ' any other screen type adds no cover here. Because a frame mounting also
                        ' matches the branch below, this combination also gets the 2579 cover.
                        If InterLockSystem_Screen = "Brio T-Kit" Or InterLockSystem_Screen = "Brio L-Kit" Then
                            CreatePartsWithDimensions("Screen Track Cover Sill-Frame Mounted Screen", "2590", "Sill", 2.25, 2.25, -1.0625, 0, -1.0625, "LapSillThrough", "LapHeadThrough",
                                                     "Screen Track Cover", oWindow, oAssembly, oInstructionList)

                        ElseIf InterLockSystem_Screen = "Genius ZigZag" Then
                            CreatePartsWithDimensions("Screen Track Cover Sill-Frame Mounted Screen", "2568", "Sill", 2.25, 2.25, -1.0625, 0, -1.0625, "LapSillThrough", "LapHeadThrough",
                                                 "Screen Track Cover", oWindow, oAssembly, oInstructionList)
                        End If

                    ElseIf FrameThickness = "2 1/4""" Then
                        'Weep Sill Threshold base 1.375 x 1.375

                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        ' A 2 1/4" frame gets the same hidden pine base as the 1 3/4" case, plus
                        ' its own threshold part. The screen mounting location is not checked
                        ' here.
                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                        oInstructionList.Add(New MultilevelBomInstruction("Frame Species", FrameSillSpecies))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Species", "Pine"))
                        oInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", color2))
                        oInstructionList.Add(New MultilevelBomInstruction("Non-Visible Part", "True"))
                        CreatePartsWithDimensions("Weep Sill Threshold Base Pine", "2584", "Sill", 1.375, 1.375, 0.0, 0, 0, "LapSillThrough", "LapHeadThrough",
                                                  "Weep Sill Threshold Base Pine", oWindow, oAssembly, oInstructionList)


                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                        oInstructionList.Add(New MultilevelBomInstruction("Frame Species", FrameSillSpecies))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Species", FourSegments))
                        oInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", color2))
                        CreatePartsWithDimensions("Weep Sill Threshold 2 1/4"" " & FourSegments, "2598", "Sill", 0.875, 2.25, -1.0625, 0, -1.0625, "LapSideThrough", "LapSideThrough",
                                                  "Weep Sill Threshold " & FourSegments, oWindow, oAssembly, oInstructionList)

                    End If
                    ' Extension-jamb mountings add a sill support, a build-up trim and a track
                    ' cover, each shifted by the pocket offsets. Example with a ValueX4 of 0.75
                    ' and a left pocket offset of 0.5: a Brio sill support gets 0.5 on the left,
                    ' while a Genius support or either build-up trim gets -0.25.
                    If ScreenMountingLocation_FD = "Extension Jamb" Or ScreenMountingLocation_FD = "Extension Jamb with Pocket" Then

                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                        oInstructionList.Add(New MultilevelBomInstruction("Frame Species", FrameSillSpecies))
                        ' Unlike the other wood parts in this block, the sill support takes the
                        ' unmapped interior species.
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Species", InteriorSpecies))
                        oInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", color2))

                        ' Interlock types other than Brio or Genius add no sill support and no
                        ' build-up trim, but the track cover below is still added.
                        If InterLockSystem_Screen = "Brio T-Kit" Or InterLockSystem_Screen = "Brio L-Kit" Then
                            CreatePartsWithDimensions("Screen Track Sill Support", "2594", "Sill", 1.125, 1.125, 0 + part330, 0, 0 + part350, "LapSillThrough", "LapHeadThrough",
                                                      "Screen Track Sill Support", oWindow, oAssembly, oInstructionList)
                        ElseIf InterLockSystem_Screen = "Genius ZigZag" Then
                            CreatePartsWithDimensions("Screen Track Sill Support", "2570", "Sill", 1.125, 1.125, -ValueX4 + part330, 0, -ValueX4 + part350, "LapSillThrough", "LapHeadThrough",
                                                       "Screen Track Sill Support", oWindow, oAssembly, oInstructionList)
                        End If

                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                        oInstructionList.Add(New MultilevelBomInstruction("Frame Species", FrameSillSpecies))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Species", FourSegments))
                        oInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", color2))
                        If InterLockSystem_Screen = "Brio T-Kit" Or InterLockSystem_Screen = "Brio L-Kit" Then
                            CreatePartsWithDimensions("Screen Build-up Trim", "2595", "Sill", 0.6875, 0.0, -ValueX4 + part330, 0, -ValueX4 + part350, "LapSillThrough", "LapHeadThrough",
                                                     "Screen Track Sill Support", oWindow, oAssembly, oInstructionList)

                        ElseIf InterLockSystem_Screen = "Genius ZigZag" Then
                            CreatePartsWithDimensions("Screen Build-up Trim", "2571", "Sill", 0.6875, 0.0, -ValueX4 + part330, 0, -ValueX4 + part350, "LapSillThrough", "LapHeadThrough",
                                                     "Screen Track Sill Support", oWindow, oAssembly, oInstructionList)
                        End If

                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                        oInstructionList.Add(New MultilevelBomInstruction("Frame Species", FrameSillSpecies))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Species", FourSegments))
                        oInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", color2))
                        ' The track cover takes the pocket offsets without the jamb thickness, for
                        ' both interlock types.
                        CreatePartsWithDimensions("Screen Track Cover Sill", "2579", "Sill", 2.25, 2.25, 0 + part330, 0, 0 + part350, "LapSillThrough", "LapHeadThrough",
                                                  "Screen Track Cover", oWindow, oAssembly, oInstructionList)

                    ElseIf ScreenMountingLocation_FD = "Frame" Or ScreenMountingLocation_FD = "" Then

                        oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                        oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                        oInstructionList.Add(New MultilevelBomInstruction("Frame Species", FrameSillSpecies))
                        oInstructionList.Add(New MultilevelBomInstruction("Interior Species", FourSegments))
                        oInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                        oInstructionList.Add(New MultilevelBomInstruction("Color", color2))
                        CreatePartsWithDimensions("Screen Track Cover Sill", "2579", "Sill", 2.25, 2.25, 0.0, 0, 0, "LapSillThrough", "LapHeadThrough",
                                                  "Screen Track Cover", oWindow, oAssembly, oInstructionList)


                    End If

                    'Weep Sill Nosing 1.28125x1.3125 
                    WidthOpm = oWindow.Width
                    For Each sillparams In oVSACom.WrappingQuestionGroups
                        If sillparams.Name = "Overall Dimensions" Then
                            For Each sillquestion In sillparams.Questions
                                If sillquestion.BackendName = "Overall Unit Dimension Width" And sillquestion.CurrentFloatValue > 0 And sillquestion.Visible = True Then
                                    WidthOpm = sillquestion.CurrentFloatValue
                                End If
                            Next
                        End If
                    Next
                    toperase = 0
                    offst = 0
                    ' Tip-to-tip offsets of this window within its window set supply the starting
                    ' left and right values for the nosing and the nosing cap.
                    it = LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsetsWindow", oWindow.ParentWindowset, _
                                                                        TipToTipTypes.WindowTipToTip, oWindow)
                    toperase = it.RightSideOffset
                    offst = it.LeftSideOffset
                    rightextn = 0.0625

                    'Weep Sill Nosing B1016
                    oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                    oInstructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
                    oInstructionList.Add(New MultilevelBomInstruction("Color", DoorSillColor_Color))
                    ' Horns count as requested when the answer is neither "No" nor blank. The
                    ' answer and any custom size are also written onto the nosing part.
                    If ExtendedHorns_FD <> "No" And ExtendedHorns_FD <> "" Then
                        oInstructionList.Add(New MultilevelBomInstruction("Extended Horns", ExtendedHorns_FD))
                        If CustomExtendedHornsSize_FD <> "" Then oInstructionList.Add(New MultilevelBomInstruction("Custom Extended Horns Size", CustomExtendedHornsSize_FD))

                        ' Any horn answer containing "6" adds 6 to both sides. For example,
                        ' starting offsets of 0.5 and 0.75 become 6.5 and 6.75.
                        If ExtendedHorns_FD.Contains("6") Then
                            offst = offst + 6
                            toperase = toperase + 6
                        End If


                        ' A custom horn size is converted from a fraction string and added on top
                        ' of any 6 already applied, so both additions can apply to the same sill.
                        If CustomExtendedHornsSize_FD <> "" Then
                            part710 = CommonConstants.Frac2Num(CustomExtendedHornsSize_FD)
                        End If

                        If part710 > 0 Then
                            offst = offst + (part710)
                            toperase = toperase + (part710)
                        End If
                    End If


                    ' The nosing runs to the offsets adjusted for horns, one for the left slot and
                    ' one for the right.
                    CreatePartsWithDimensions("Weep Sill Nosing", "B1016", "Sill", 1.28125, 1.3125, offst, 0, toperase, "LapSillThrough", "LapHeadThrough",
                                              "Weep Sill Nosing", oWindow, oAssembly, oInstructionList)

                    'Weep Sill Nosing cap 1.28125x1.28125 

                    oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
                    oInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                    oInstructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
                    oInstructionList.Add(New MultilevelBomInstruction("Color", DoorSillColor_Color))
                    ' The cap repeats the horn instructions. It reuses offst and toperase as
                    ' already adjusted, so it must come after the horn block and matches the
                    ' nosing exactly.
                    If ExtendedHorns_FD <> "No" And ExtendedHorns_FD <> "" Then
                        oInstructionList.Add(New MultilevelBomInstruction("Extended Horns", ExtendedHorns_FD))
                        If CustomExtendedHornsSize_FD <> "" Then oInstructionList.Add(New MultilevelBomInstruction("Custom Extended Horns Size", CustomExtendedHornsSize_FD))
                    End If

                    CreatePartsWithDimensions("Weep Sill Nosing Cap", "B1018", "Sill", 1.28125, 1.28125, offst, 0, toperase, "LapSillThrough", "LapHeadThrough",
                                              "Weep Sill Nosing Cap", oWindow, oAssembly, oInstructionList)


            End Select
        End If
        ' Each part that still has no Cut Length instruction gets its frame component lengths
        ' worked out from FrameSegments and the part's own settings, rotated, and written back as
        ' geometry instructions. Parts added after this loop are not visited, and the recessed and
        ' weatherstrip parts below bring their own cut lengths.
        For Each FoldPart In oAssembly.Parts
            If FoldPart.Instructions.Item("Cut Length") Is Nothing Then
                SegmentTypes = CSSharedFunctions.RotateCompSegments(SharedLibrary.CalcComLengthHelpers.CalcCompLengths(FrameSegments, WoodGetFrameCompSettings(oAssembly, FoldPart)))
                WoodPopulateGeoBomInstructionValues(oWindow, oAssembly, FoldPart, SegmentTypes)
                Framecategory = ""

                If FoldPart.Instructions.Item("Part Class") IsNot Nothing Then Framecategory = FoldPart.Instructions.Item("Part Class").Value
            End If
        Next

        ' Recessed sills get track and support channels bought in stock lengths; every other sill
        ' type, including a weep sill, gets the weatherstrip and end-plug set in the Else branch.
        If DoorSillType = "Recessed Non-Weep Sill" Or DoorSillType = "Recessed Weep Sill" Then
            oExtendedInstructlist = New MultilevelBomInstructionList
            nump7 = oWindow.Width
            SillLength = ""
            part720 = 0
            Dim QtyPart As Single = 1
            ' Stock length and piece count come from the window width. Widths up to about 118.11
            ' take one 3000MM piece, up to about 157.48 one 4000MM piece, and up to about 236.22
            ' one 6000MM piece. Wider units fall through to the nested selections. For example, a
            ' width of 300 gives two 4000MM pieces, and 500 gives three 6000MM pieces.
            Select Case nump7
                Case Is <= 118.1099F
                    SillLength = "3000MM"
                    part720 = 118.109375
                Case Is <= 157.4798F
                    SillLength = "4000MM"
                    part720 = 157.48438
                Case Is <= 236.2198F
                    SillLength = "6000MM"
                    part720 = 239.21875
                Case Else
                    ' This nested selection is reached only by widths above 236.2198 and sets a
                    ' quantity of 2.
                    Select Case nump7
                        Case Is <= 236.2198F
                            SillLength = "3000MM"
                            part720 = 118.109375
                            QtyPart = 2
                        Case Is <= 314.9596F
                            SillLength = "4000MM"
                            part720 = 157.48438
                            QtyPart = 2
                        Case Is <= 472.4396F
                            SillLength = "6000MM"
                            part720 = 239.21875
                            QtyPart = 2
                        Case Else
                            ' This selection is reached only by widths above 472.4396 and sets a
                            ' quantity of 3. Widths past 708.6594 still get three 6000MM pieces.
                            Select Case nump7
                                Case Is <= 354.3297F
                                    SillLength = "3000MM"
                                    part720 = 118.109375
                                    QtyPart = 3
                                Case Is <= 472.4394F
                                    SillLength = "4000MM"
                                    part720 = 157.48438
                                    QtyPart = 3
                                Case Is <= 708.6594F
                                    SillLength = "6000MM"
                                    part720 = 239.21875
                                    QtyPart = 3
                                Case Else
                                    SillLength = "6000MM"
                                    part720 = 239.21875
                                    QtyPart = 3
                            End Select
                    End Select
            End Select

            ' The track channel is cut to the full window width, while Part Length records the
            ' stock length chosen above. For example, a width of 100 gives a cut of 100, a part
            ' length of 118.109375 and a quantity of 1.
            oExtendedInstructlist.Add(New MultilevelBomInstruction("Cut Length", CStr(nump7)))
            oExtendedInstructlist.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oExtendedInstructlist.Add(New MultilevelBomInstruction("Part Length", CStr(part720)))
            oExtendedInstructlist.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            CreatePartByLookup(oAssembly, "Hardware", "BHDFD", "", "Sill Track Channel " + SillLength, QtyPart, "", "Sill Track Channel", ProductSequenceCode, oExtendedInstructlist, Nothing)

            ' The support channel is 2.125 shorter than the track, so a width of 100 gives 97.875.
            oExtendedInstructlist.Add(New MultilevelBomInstruction("Cut Length", CStr(nump7 - 2.125)))
            oExtendedInstructlist.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oExtendedInstructlist.Add(New MultilevelBomInstruction("Part Length", CStr(part720)))
            oExtendedInstructlist.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
            CreatePartByLookup(oAssembly, "Hardware", "BHDFD", "", "Sill Support Channel " + SillLength, QtyPart, "", "Sill Support Channel", ProductSequenceCode, oExtendedInstructlist, Nothing)

            oExtendedInstructlist.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oExtendedInstructlist.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
            ' Two end plugs are added for every recessed sill, whatever its width.
            CreatePartByLookup(oAssembly, "Hardware", "BHDFD", "5152020", "End Plug Recessed Sill FD", 2.0, "", "End Plug", ProductSequenceCode, oExtendedInstructlist, Nothing)

        Else
            oSill = New MultilevelBomInstructionList

            ' The weatherstrip is cut 2.125 shorter than the window width, so a width of 120 gives
            ' 117.875. Cut length and part length are the same value.
            part700 = CSng(oWindow.Width - 2.125)
            part701 = part700
            color1 = "B5089"
            ' A black weatherstrip uses profile B5339 and any other colour B5089. color1 follows
            ' the same choice and is passed as the lookup colour code.
            If WeatherstripColor = "Black" Then
                oSill.Add(New MultilevelBomInstruction("Profile", "B5339"))
                color1 = "B5339"
            Else
                oSill.Add(New MultilevelBomInstruction("Profile", "B5089"))
            End If

            oSill.Add(New MultilevelBomInstruction("Cut Length", CStr(part700)))
            oSill.Add(New MultilevelBomInstruction("Part Length", CStr(part701)))
            oSill.Add(New MultilevelBomInstruction("Weatherstrip Color", WeatherstripColor))
            oSill.Add(New MultilevelBomInstruction("Part Orientation", "Sill"))
            oSill.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oSill.Add(New MultilevelBomInstruction("Part Class", "Weatherstrip"))
            ' The part name carries the colour, for example "Sill Weatherstrip Black".
            If WeatherstripColor = "Black" Then
                CreatePartByLookup(oAssembly, "Weatherstrip", "B5339", color1, "Sill Weatherstrip " + WeatherstripColor, 1.0, WeatherstripColor, "Sill Weatherstrip " + WeatherstripColor, ProductSequenceCode, oSill, Nothing)
            Else
                CreatePartByLookup(oAssembly, "Weatherstrip", "B5089", color1, "Sill Weatherstrip " + WeatherstripColor, 1.0, WeatherstripColor, "Sill Weatherstrip " + WeatherstripColor, ProductSequenceCode, oSill, Nothing)
            End If

            ' The end plugs and caps that follow are hardware with fixed lookup codes. Each one
            ' names its Left or Right orientation through the shared oSill list just before it is
            ' created.
            oSill.Add(New MultilevelBomInstruction("Profile", "BHDTD"))
            oSill.Add(New MultilevelBomInstruction("Part Orientation", "Left"))
            oSill.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oSill.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
            CreatePartByLookup(oAssembly, "Hardware", "BHDTD", "5022080", "End Plug Weep Sill Base Left", 1.0, "", "End Plug Weep Sill Base", ProductSequenceCode, oSill, Nothing)

            oSill.Add(New MultilevelBomInstruction("Profile", "BHDTD"))
            oSill.Add(New MultilevelBomInstruction("Part Orientation", "Right"))
            oSill.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oSill.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
            CreatePartByLookup(oAssembly, "Hardware", "BHDTD", "5022420", "End Plug Weep Sill Base Right", 1.0, "", "End Plug Weep Sill Base", ProductSequenceCode, oSill, Nothing)

            oSill.Add(New MultilevelBomInstruction("Profile", "BHDTD"))
            oSill.Add(New MultilevelBomInstruction("Part Orientation", "Left"))
            oSill.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oSill.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
            CreatePartByLookup(oAssembly, "Hardware", "BHDTD", "5021890", "End Cap Weep Sill Nosing Left", 1.0, "", "End Cap Weep Sill Nosing", ProductSequenceCode, oSill, Nothing)

            oSill.Add(New MultilevelBomInstruction("Profile", "BHDTD"))
            oSill.Add(New MultilevelBomInstruction("Part Orientation", "Right"))
            oSill.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oSill.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
            CreatePartByLookup(oAssembly, "Hardware", "BHDTD", "5021890", "End Cap Weep Sill Nosing Right", 1.0, "", "End Cap Weep Sill Nosing", ProductSequenceCode, oSill, Nothing)

            oSill.Add(New MultilevelBomInstruction("Profile", "BHDTD"))
            oSill.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
            oSill.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
            ' The last cap entry is added with a quantity of 2 and no orientation instruction.
            CreatePartByLookup(oAssembly, "Hardware", "BHDTD", "5006380", "End Cap Weep Sill Nosing", 2.0, "", "End Cap Weep Sill Nosing", ProductSequenceCode, oSill, Nothing)
        End If
    End Sub

#End Region

End Class
