' Builds the multilevel bill of materials for a pivot door frame. The method reads species, colour
' and finish values from the assembly's instructions and reads answers from the unit and its
' parent wrapping. It then walks the frame's component segments one at a time. Head and jamb
' segments get an aluminum nosing and a wood jamb part, and jambs also get stop parts whose cut
' lengths depend on the sill type. The sill segment gets a sill extrusion and a closure
' reinforcement unless the sill type is "No Sill". One instruction list is shared by every part
' created, and the assembly's parts are sorted after the loop.
Option Strict Off
Option Explicit On

Imports System
Imports System.Math
Imports ZALDETIA.Utilities.GlobalFunctions
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.ClassLibrary
Imports ZALDETIA.Utilities
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Reflection
Imports System.ComponentModel
Imports System.IO.Path
Imports System.Collections.Generic


Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "MULTI-LEVEL BOM Creators"

#Region "Frame Parts"
    ''' <summary>
    ''' Adds frame parts for one door unit to oAssembly. oSegs is reassigned locally after rotation;
    ''' because the array is passed ByVal, the caller keeps its own reference. Every geometry part
    ''' call receives the rotated array together with the current segment.
    ''' </summary>
    Private Sub CreateBOMParts_PivotDoor_Frame(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oSegs() As CompSegment)

        '~~> Declares
        Dim vsaCommon As VSACommon
        ' This one list is handed to every part call in the loop, and entries are only appended in
        ' this method. Each part call therefore receives the list as it stands at that moment,
        ' including entries added for earlier parts and earlier segments.
        Dim ExtendedHornsList As New CommonLibrary.MultilevelBomInstructionList
        Dim WS_SubunitsList As WindowList
        Dim oSettings As CompSettings
        ' Declared as Object so it can hold whatever Frac2Num returns. With Option Strict Off, it
        ' is added to the Single CutLength by late binding.
        Dim ExtendedHornslistqty As Object
        Dim CutLength As Single
        Dim backglassslidelength As Single
        Dim JambStopSpacerHeightAdjustment As Single
        Dim GlazingBeadHeightOffset As Single
        Dim compensator As Single
        Dim HornLength As Single
        Dim JambStopSpacerOffset As Single
        Dim DoorProductSize As Single
        Dim DoorSillOverallLength As Single
        Dim BottomMullBottomRadius As Single
        Dim SillSize As Single
        Dim JambStopCoverBaseAdjustment As Single
        Dim GlazingBeadWidth As Single
        Dim UnitWidth As Single

        Dim FrameLeftOperation As String
        Dim FoyerProductType As String
        Dim FoyerPosition As String
        Dim GroupColor As String
        Dim HardwareSet As String
        Dim slashcode As String
        Dim PartLoad As String
        Dim OverrideTubeSize As String
        Dim PartLevel As String
        Dim JambStopCoverSize As String
        Dim PartDescription As String
        Dim DoorProductLocation As String

        Dim WS As String    'Weatherstrip Color
        Dim CasingJambDepthStr As String, CasingJambDepth As Single, JambExtensionDepth As Single

        ' Sequence code for the frame level, passed as the level argument to every
        ' CreatePartByLookup call below.
        Dim doorparts_level As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", CType(oWindow.ParentCommon, VSACommon), CType(oWindow, Window))
        '~~> Set reference to VSAParent
        vsaCommon = CType(oWindow.ParentCommon, VSACommon)

        '~~> Adds all the required AssemblyInstructions
        AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)

        '########## Retrieve AssemblyInstruction Values Set In AddSpeciesFinishAssemblyInstructions_Frames ##########

        FrameLeftOperation = GetInstructionValues(oAssembly.Instructions("Frame Species"))
        ' The variable names do not match the instructions they read. FoyerProductType holds the
        ' interior species, FoyerPosition the exterior species, GroupColor the exterior color and
        ' HardwareSet the finish type. All of these rely on the instructions added by the call
        ' above.
        FoyerProductType = GetInstructionValues(oAssembly.Instructions("Interior Species"))
        FoyerPosition = GetInstructionValues(oAssembly.Instructions("Exterior Species"))
        GroupColor = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
        HardwareSet = GetInstructionValues(oAssembly.Instructions("Finish Type"))

        Dim Exterior_MilenixColorCode, Exterior_ColorAbbreviation, ExteriorColor_QA As String
        Dim interiorscolor As String
        Dim InteriorColor As String

        Dim oframeSpec As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        ' The exterior description supplies the color code, abbreviation and QA value attached to
        ' each exterior-colored aluminum part. The interior description supplies the color put on
        ' the wood parts.
        oframeSpec = CSSharedFunctions.GetSpeciesFinishColorDescription(CType(oWindow, Window), "Frame", "Exterior", True)
        Dim oInteriorSpec As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        oInteriorSpec = CSSharedFunctions.GetSpeciesFinishColorDescription(CType(oWindow, Window), "Frame", "Interior", True)

        Exterior_MilenixColorCode = oframeSpec.ColorCode
        Exterior_ColorAbbreviation = oframeSpec.ColorAbbreviation
        ExteriorColor_QA = oframeSpec.Color_QA

        interiorscolor = oInteriorSpec.ColorFinish
        InteriorColor = oframeSpec.ColorFinish

        ' Hinging ("L" or "R") and Operation ("Inswing" or "Outswing") decide which jamb gets
        ' which stop parts. Any other Operation value sends both jambs into the interior stop
        ' branch with wood part 2540.
        Dim hingeside As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        Dim DoorOperation As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)
        ' Sill answers come from the parent wrapping rather than the unit, hence the cast to
        ' VSAWrapping. SillType sets the weatherstrip deductions and the ADA adjustments, and it
        ' decides whether sill parts are made at all.
        Dim SillType As String = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Door Sill", True)
        Dim Hardware As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True)

        Dim DoorSillColor As String = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Door Sill Color", True)
        ' The sill color answer is split in two: a color, used for the sill lookup codes and
        ' descriptions, and a finish type, attached as the Finish Type instruction.
        Dim DoorSillColor_Color As String = GetDoorSillColor_Color(DoorSillColor)
        Dim DoorSillColor_FinishType As String = GetDoorSillColor_FinishType(DoorSillColor)

        Dim FrameLeftFrameThickness As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True)

        WS = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Weatherstrip Color", True)

        CasingJambDepthStr = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True)
        CasingJambDepth = Frac2Num(CasingJambDepthStr)
        JambExtensionDepth = CasingJambDepth

        ' The horns answer decides whether the sill is lengthened. The custom size answer is kept
        ' as text for the instructions and as a Frac2Num number for the length.
        Dim ExtendedHornsDefault As String = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Extended Horns", True)
        Dim ExtendedHornsBackEndValue As String = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Custom Extended Horns Size", True)

        ' Added to the sill cut length only when the custom size text is non-empty.
        ExtendedHornslistqty = Frac2Num(ExtendedHornsBackEndValue)

        ' Working values are reset before the segment loop; they are scratch values that each
        ' branch sets before use.
        SillSize = 0
        slashcode = ""
        PartLoad = ""
        OverrideTubeSize = ""
        PartLevel = ""
        JambStopCoverSize = ""
        CutLength = 0
        backglassslidelength = 0
        PartDescription = ""
        DoorProductLocation = ""
        DoorProductSize = 0
        oSettings = New CompSettings
        JambStopSpacerOffset = 0
        GlazingBeadWidth = 0
        HornLength = 0
        GlazingBeadHeightOffset = 0
        BottomMullBottomRadius = 0
        JambStopCoverBaseAdjustment = 0
        compensator = 0
        JambStopSpacerHeightAdjustment = 0
        DoorSillOverallLength = 0

        '~~> BackendString
        WS_SubunitsList = oWindow.SubUnits.GetByType(SubUnitTypes.Sash)
        ' Starts from the unit's own width. A visible, positive "Overall Unit Dimension Width"
        ' answer in the wrapping replaces it, and if several match, the last one checked wins.
        ' This width becomes the sill's starting cut length.
        UnitWidth = oWindow.Width

        Dim oQuestGroup As WeltaRia.QuestionGroup
        Dim oTempQuest As Question
        For Each oQuestGroup In vsaCommon.WrappingQuestionGroups
            If oQuestGroup.Name = "Overall Dimensions" Then
                For Each oTempQuest In oQuestGroup.Questions
                    ' The test uses And, not AndAlso, so all three conditions are evaluated for
                    ' every question in the group.
                    If oTempQuest.BackendName = "Overall Unit Dimension Width" And oTempQuest.CurrentFloatValue > 0 And oTempQuest.Visible Then
                        UnitWidth = oTempQuest.CurrentFloatValue
                    End If
                Next
            End If
        Next

        compensator = 0
        DoorSillOverallLength = 0

        '~~> Will return sub-units for Call out
        Dim unitsashcons As New WindowList
        Dim JambMull As Mull = Nothing
        Dim JumboMullComp As Mull = Nothing
        Dim ProcessLeftMull As Boolean = False
        Dim ProcessRightMull As Boolean = False
        ' Both sill flags start True; their values after the helper call below set how many horn
        ' additions the sill receives.
        Dim ProcessMullSill As Boolean = True
        Dim ProcessMullHead As Boolean = True
        ' Fills unitsashcons with the sub-units for the call-out and sets the mull references and
        ' process flags. The list and the sill/head flags feed the sill's unit list and horn
        ' length.
        GetExteriorDoorAlignedAtSill_FieldAndFactoryMulled(oWindow, unitsashcons, JambMull, JumboMullComp, ProcessLeftMull, ProcessRightMull, ProcessMullSill, ProcessMullHead)
        Dim sashatsill As String = ""
        ' Collects the visual indicator of each sub-unit whose StartY is 0, joined with ", ". For
        ' example, sub-units A and C at StartY 0 give "A, C, ".
        For Each Indywindowconsingle As AWindow In unitsashcons
            If Indywindowconsingle.StartY = 0 Then
                sashatsill &= Indywindowconsingle.VisualIndicator & ", "
            End If
        Next
        ' Drops the trailing separator, so "A, C, " becomes "A, C". An empty result stays empty
        ' and is still passed as Part For Units.
        If sashatsill.EndsWith(", ") Then
            sashatsill = sashatsill.Remove(sashatsill.Length - 2, 2)
        End If

        ' Segments are rotated before the loop, and the loop and every geometry call see the
        ' rotated order.
        oSegs = RotateCompSegments(oSegs)

        ' ***** ---------- frame parts ---------- *****
        Dim CompSeg As CompSegment, compsegloc As String

        For Each CompSeg In oSegs
            ' The orientation name picks the branch. "Sill" goes to the sill parts, and "Head"
            ' gets only the nosing and the wood part. Every other orientation also gets stop
            ' parts.
            compsegloc = CompSeg.Orientation.ToString

            If compsegloc <> "Sill" Then
                PartLevel = "Exterior Nosing"
                PartLoad = "BU608"

                PartDescription = BOM_CreatePartDescription(PartLevel, "", GroupColor, compsegloc, False)

                ' Exterior color details for the aluminum nosing. These stay in the shared list
                ' for every part created after it.
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Color", GroupColor))
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", HardwareSet))
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", Exterior_MilenixColorCode))
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", Exterior_ColorAbbreviation))
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", ExteriorColor_QA))

                ' An ADA thermal-break sill sets this adjustment argument to -0.5; every other
                ' sill type uses 0.
                JambStopCoverBaseAdjustment = 0
                If SillType = "ADA-compliant w/ Thermal Break" Then
                    JambStopCoverBaseAdjustment = -0.5
                End If
                ' The same oSettings object is reused by all geometry parts. Each
                ' CreatePartGeoBOM_CreatePart here is therefore preceded by its own settings call
                ' on that object.
                CreatePartGeoBOM_GetCompSettings(0, 7 / 8, 7 / 8, 7 / 8, JambStopCoverBaseAdjustment, 0, 0, 0, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oSettings)
                CreatePartGeoBOM_CreatePart(PartDescription, PartLoad, "Aluminum Extrusion", PartLevel, 0, oSettings, oWindow, oAssembly, oSegs, CompSeg, ExtendedHornsList)

                ' For inswing and outswing doors, 2541 goes on the jamb that does not get the
                ' exterior stop set; 2540 goes on the head and the other jamb. For example,
                ' Inswing with hinge "L" on LeftSide gives 2541, and Outswing with hinge "R" on
                ' LeftSide also gives 2541. Because And binds tighter than Or, the Not Head test
                ' belongs only to the Outswing half.
                PartLoad = "2540"
                If DoorOperation = "Inswing" And (compsegloc = "LeftSide" And hingeside = "L" Or compsegloc = "RightSide" And hingeside = "R") Or DoorOperation = "Outswing" And (compsegloc = "LeftSide" And hingeside = "R" Or compsegloc = "RightSide" And hingeside = "L") And Not compsegloc = "Head" Then
                    PartLoad = "2541"
                End If

                ' Interior species and color for the wood part, with "-" as the exterior species.
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", FoyerProductType))
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", "-"))
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Color", interiorscolor))

                PartDescription = BOM_CreatePartDescription(PartLevel, FoyerProductType, "", compsegloc, False)

                ' Same -0.5 ADA adjustment as the nosing; the settings call differs from the
                ' nosing's only by the "HD" code.
                JambStopCoverBaseAdjustment = 0
                If SillType = "ADA-compliant w/ Thermal Break" Then
                    JambStopCoverBaseAdjustment = -0.5
                End If
                CreatePartGeoBOM_GetCompSettings(0, 7 / 8, 7 / 8, 7 / 8, JambStopCoverBaseAdjustment, 0, 0, 0, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oSettings)
                CreatePartGeoBOM_CreatePart(PartDescription, PartLoad, "Wood Part", PartLevel, 0, oSettings, oWindow, oAssembly, oSegs, CompSeg, ExtendedHornsList)

                ' The exterior stop set goes on the jamb opposite the hinges for an inswing door
                ' and on the hinge jamb for an outswing door. For example, Inswing with hinge "R"
                ' puts it on LeftSide. This is the complement of the 2541 test, so the two jambs
                ' of one door split between this branch and the interior one.
                If DoorOperation = "Inswing" And (hingeside = "R" And compsegloc = "LeftSide" Or hingeside = "L" And compsegloc = "RightSide") Or DoorOperation = "Outswing" And (hingeside = "R" And compsegloc = "RightSide" Or hingeside = "L" And compsegloc = "LeftSide") Then
                    PartLevel = "Exterior Stop Base"
                    PartLoad = "BU501"

                    PartDescription = BOM_CreatePartDescription(PartLevel, "", "Mill", compsegloc, False)

                    ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Mill"))
                    ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", "Mill"))

                    ' The ADA value is written relative to the height adjustment: -1.234375 -
                    ' (-0.734375) = -0.5, the same net shift as the nosing.
                    JambStopSpacerHeightAdjustment = -0.734375
                    JambStopCoverBaseAdjustment = 0
                    If SillType = "ADA-compliant w/ Thermal Break" Then
                        JambStopCoverBaseAdjustment = -1.234375 - JambStopSpacerHeightAdjustment
                    End If
                    CreatePartGeoBOM_GetCompSettings(0, 0.40625, 0, 0.40625, JambStopCoverBaseAdjustment, -0.609375, JambStopSpacerHeightAdjustment, -0.609375, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSettings)
                    CreatePartGeoBOM_CreatePart(PartDescription, PartLoad, "Aluminum Extrusion", PartLevel, 0, oSettings, oWindow, oAssembly, oSegs, CompSeg, ExtendedHornsList)

                    PartLevel = "Exterior Jamb Stop Cover"
                    PartLoad = "BU500"

                    ' The stop cover carries the exterior color details, while the stop base above
                    ' is listed as Mill.
                    PartDescription = BOM_CreatePartDescription(PartLevel, "", GroupColor, compsegloc, False)

                    ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Color", GroupColor))
                    ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", HardwareSet))
                    ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", Exterior_MilenixColorCode))
                    ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", Exterior_ColorAbbreviation))
                    ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", ExteriorColor_QA))

                    ' Same pattern with the cover's own height adjustment: -1.375 - (-0.875) =
                    ' -0.5.
                    JambStopSpacerHeightAdjustment = -0.875
                    JambStopCoverBaseAdjustment = 0
                    If SillType = "ADA-compliant w/ Thermal Break" Then
                        JambStopCoverBaseAdjustment = -1.375 - JambStopSpacerHeightAdjustment
                    End If
                    CreatePartGeoBOM_GetCompSettings(0, 0.703125, 0, 0.703125, JambStopCoverBaseAdjustment, -0.675, JambStopSpacerHeightAdjustment, -0.675, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSettings)
                    CreatePartGeoBOM_CreatePart(PartDescription, PartLoad, "Aluminum Extrusion", PartLevel, 0, oSettings, oWindow, oAssembly, oSegs, CompSeg, ExtendedHornsList)

                    PartLevel = "Exterior Jamb Stop Weatherstrip"
                    PartLoad = "B5340"

                    ' The weatherstrip is cut to the segment length less 1.625 for an ADA sill, or
                    ' less 7/8 with no sill. For example, 80 becomes 78.375 or 79.125. Any other
                    ' sill type leaves 0.
                    CutLength = 0
                    If SillType = "ADA-compliant w/ Thermal Break" Then
                        CutLength = CompSeg.CompLength - 1.625
                    ElseIf SillType = "No Sill" Then
                        CutLength = CompSeg.CompLength - 7 / 8
                    End If
                    PartDescription = BOM_CreatePartDescription(PartLevel, "", "", compsegloc, False)

                    ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CutLength))

                    ' The weatherstrip is created by lookup rather than geometry, with quantity 1
                    ' and the frame sequence code as its level.
                    CreatePartByLookup(oAssembly, "Vinyl Component", PartLoad, PartLoad, PartDescription, 1, "", PartLevel, doorparts_level, ExtendedHornsList, Nothing)
                ElseIf compsegloc <> "Head" Then
                    PartLevel = "Interior Stop"
                    PartLoad = "2542"

                    PartDescription = BOM_CreatePartDescription(PartLevel, FoyerProductType, "", compsegloc, False)

                    ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", FoyerProductType))
                    ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", "-"))
                    ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Color", interiorscolor))

                    ' Same net -0.5 ADA shift as the exterior stop cover: -1.375 - (-0.875).
                    JambStopSpacerHeightAdjustment = -0.875
                    JambStopCoverBaseAdjustment = 0
                    If SillType = "ADA-compliant w/ Thermal Break" Then
                        JambStopCoverBaseAdjustment = -1.375 - JambStopSpacerHeightAdjustment
                    End If
                    CreatePartGeoBOM_GetCompSettings(0, 0.7265625, 0, 0.7265625, JambStopCoverBaseAdjustment, -0.6484375, JambStopSpacerHeightAdjustment, -0.6484375, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSettings)
                    CreatePartGeoBOM_CreatePart(PartDescription, PartLoad, "Wood Part", PartLevel, 0, oSettings, oWindow, oAssembly, oSegs, CompSeg, ExtendedHornsList)

                    PartLevel = "Interior Jamb Stop Weatherstrip"
                    PartLoad = "B5340"

                    ' Same deductions as the exterior weatherstrip: 1.625 for an ADA sill, 7/8 for
                    ' no sill, otherwise 0.
                    CutLength = 0
                    If SillType = "ADA-compliant w/ Thermal Break" Then
                        CutLength = CompSeg.CompLength - 1.625
                    ElseIf SillType = "No Sill" Then
                        CutLength = CompSeg.CompLength - 7 / 8
                    End If

                    PartDescription = BOM_CreatePartDescription(PartLevel, "", "", compsegloc, False)

                    ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CutLength))

                    CreatePartByLookup(oAssembly, "Vinyl Component", PartLoad, PartLoad, PartDescription, 1, "", PartLevel, doorparts_level, ExtendedHornsList, Nothing)
                End If
            ElseIf SillType <> "No Sill" Then
                PartLevel = "Handicap Sill"
                Dim sillpartcolor As String = ""
                ' Full Length Lock Pull hardware takes a different sill extrusion. Within each
                ' extrusion, the sill color picks the lookup code, and colors other than Dark
                ' Bronze and Clear leave the code empty.
                If Hardware = "Full Length Lock Pull" Then
                    PartLoad = "B1106"
                    Select Case DoorSillColor_Color
                        Case "Dark Bronze"
                            sillpartcolor = "5175660"
                        Case "Clear"
                            sillpartcolor = "5156780"
                    End Select
                Else
                    PartLoad = "B1044"
                    Select Case DoorSillColor_Color
                        Case "Dark Bronze"
                            sillpartcolor = "5071030"
                        Case "Clear"
                            sillpartcolor = "5156660"
                    End Select
                End If

                PartDescription = BOM_CreatePartDescription(PartLevel, "", DoorSillColor_Color, compsegloc, False)
                ' These entries tie the sill parts to the sill parent assembly.
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("1174W - Swing Door Sill Assembly", "10 Metal"))
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Sill"))
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Color", DoorSillColor_Color))
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))

                ' The sill starts at UnitWidth, which is the overall width answer if one applied,
                ' otherwise the window width.
                CutLength = UnitWidth

                ' Horns are added only when the answer is neither "No" nor empty and at least one
                ' flag is set. A non-Custom choice adds 6 per set flag, so a 36 wide unit with
                ' both flags set becomes 48.
                If Not ExtendedHornsDefault = "No" And Not ExtendedHornsDefault = "" And (ProcessMullSill Or ProcessMullHead) Then
                    ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Extended Horns", ExtendedHornsDefault))
                    If Not ExtendedHornsDefault = "Custom" And ProcessMullSill Then
                        CutLength += 6
                    End If
                    If Not ExtendedHornsDefault = "Custom" And ProcessMullHead Then
                        CutLength += 6
                    End If

                    ' A non-empty custom size adds its numeric value once per set flag, and this
                    ' also happens when the choice is not "Custom". For example, if Frac2Num gives
                    ' 1.5 with both flags set under "Custom", 36 becomes 39.
                    If ExtendedHornsBackEndValue <> "" Then
                        ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Custom Extended Horns Size", ExtendedHornsBackEndValue))
                        ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Extended Horns", ExtendedHornsDefault & " " & ExtendedHornsBackEndValue))

                        If ProcessMullSill Then
                            ' Late-bound addition of the Object value; the sum is stored back as a
                            ' Single.
                            CutLength = CutLength + ExtendedHornslistqty
                        End If
                        If ProcessMullHead Then
                            CutLength = CutLength + ExtendedHornslistqty
                        End If
                    End If
                End If

                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CutLength))
                ' Lists the sub-units at StartY 0 that this sill serves.
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Part For Units", sashatsill))
                CreatePartByLookup(oAssembly, "Aluminum Extrusion", PartLoad, sillpartcolor, PartDescription, 1, DoorSillColor_Color, PartLevel, doorparts_level, ExtendedHornsList, Nothing)

                ' The reinforcement uses one extrusion whatever the hardware, and its color code
                ' is chosen the same way as the sill's. Colors other than the two listed leave the
                ' code empty here as well.
                PartLevel = "Sill Closure Reinforcement"
                PartLoad = "B1046"

                Select Case DoorSillColor_Color
                    Case "Dark Bronze"
                        sillpartcolor = "5070970"
                    Case "Clear"
                        sillpartcolor = "5156530"
                End Select

                PartDescription = BOM_CreatePartDescription(PartLevel, "", DoorSillColor_Color, compsegloc, False)
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("1174W - Swing Door Sill Assembly", "10 Metal"))
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Sill"))
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Color", DoorSillColor_Color))
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
                ' The reinforcement cut length is fixed at 24 rather than derived from the unit
                ' width or horns.
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", 24))
                ExtendedHornsList.Add(New CommonLibrary.MultilevelBomInstruction("Part For Units", sashatsill))
                CreatePartByLookup(oAssembly, "Aluminum Extrusion", PartLoad, sillpartcolor, PartDescription, 1, DoorSillColor_Color, PartLevel, doorparts_level, ExtendedHornsList, Nothing)
            End If
        Next

        ' Sorts once, after every segment has added its parts, so the assembly's part order
        ' follows Parts.Sort instead of creation order.
        oAssembly.Parts.Sort()
    End Sub
#End Region


#End Region

End Class
