' Builds the frame-level bill of materials for a VistaLuxe casement or awning window by reading
' the unit's configuration answers and colour data and then walking each rotated frame segment.
' For every segment it adds a sub frame, an exterior nosing, an interior stop or operator cover
' (or both), and, depending on hinging and options, weatherstrip, Evo operator kit jigs and a
' threshold or special sill. A single instruction list, a barb counter and the mull flags are
' shared across all segments of the loop. After the loop it adds one connection barb line if any
' barbs were counted, appends the core instructions and sorts the assembly's parts.
Option Strict Off
Option Explicit On
Imports System.Collections.Generic
Imports System.Math
Imports ZALDETIA.Tables
Imports VB = Microsoft.VisualBasic
Imports TormeVex
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "BOM Assembly Functions"


    ''' <summary>
    ''' Expects oSegs to be the frame's component segments; they are replaced by the result of
    ''' RotateCompSegments before use, and that same array is handed to every part-creation call.
    ''' oAssembly receives most parts, but stops and operator covers may be redirected to the unit's
    ''' Sash sub-BOM.
    ''' </summary>
    Private Sub CreateBOMParts_VistaLuxeCasementAwning_Frame(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs() As CompSegment)

        '*****************************************************************
        'VISTALUXE
        '*****************************************************************

        Dim bFactoryMull, bFieldMull, bMarvelOperator, bVistaLuxe2Core, bUseAltParts As Boolean
        Dim oCommon As VSACommon = CType(oWindow.ParentCommon, VSACommon)
        ' Interior casing info keyed by mull. It is consulted only when placing the threshold, to
        ' decide how far the threshold runs under a neighbouring mull.
        Dim dictMullCasing As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo)
        ' Running total of connection barbs. It is only incremented in the Marvel operator sill
        ' branch and only consumed after the loop.
        Dim iBarbQty As Integer
        ' One list is shared by every part created in this method, and the method never clears it
        ' itself. Instructions are added just before each part is created.
        Dim oInstructions As MultilevelBomInstructionList
        Dim oMulls As MullList
        Dim oExtColorInfo, oIntColorInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
        dictMullCasing = CSSharedFunctions.GetInteriorMullCasingInfo(oSMG)
        Dim sngLength As Single
        ' The custom floor/sill value is negated so it can be added directly to sill offsets and
        ' side lengths. Zero selects the threshold path at the sill; any other value selects
        ' CreateBOMParts_VistaLuxe_Sill.
        Dim sngFloorOffset As Single = -CSSharedFunctions.CustomValue("ReturnFloorSillOffset", oWindow.ParentCommon, oWindow)
        oInstructions = New MultilevelBomInstructionList
        Dim sColorAbbreviation, sColorCode, sColorQA, sExtColor, sExtFinish, sExtSpecies, sFinishType, sFrameSpecies, sFrameStyle, sHinging, sIntFinish, sIntSpecies, sUnitType, sDescription, sPartName As String
        Dim sSequenceCode As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)
        ' The species and finish instructions must be added to the assembly before the five
        ' lookups below, which read them back by name.
        AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)
        sFrameSpecies = GetInstructionValues(oAssembly.Instructions("Frame Species"))
        sIntSpecies = GetInstructionValues(oAssembly.Instructions("Interior Species"))
        sExtSpecies = GetInstructionValues(oAssembly.Instructions("Exterior Species"))
        sExtColor = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
        sFinishType = GetInstructionValues(oAssembly.Instructions("Finish Type"))
        Dim sPartNumber, sScreen, sStopProfile, sVintage, sHardware As String
        Dim oMull As Mull
        Dim oSettings As CompSettings
        Dim oSeg As CompSegment
        Dim oTargetAssembly As MultilevelBom
        Dim sngHeadOffset, sngLeftOffset, sngLeftWidth, sngRightOffset, sngRightWidth, sngSillOffset, sngSillWidth As Single
        Dim sSuffix, sStopColor, sOrientation, sSillCut As String
        Dim oJigPart1, oJigPart2 As MultilevelBomPart
        Dim bLeftAligned, bRightAligned As Boolean
        Dim oLeftMull, oRightMull As Mull
        Dim oAlignedWindows As WindowList
        Dim sThresholdSpecies As String
        ' Back-end question answers drive every branch below. Hinging is compared with "S", "L",
        ' "R" and "V"; an empty default means none of those branches match.
        sHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        sFrameStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Style", True, "")
        sStopProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Stop Profile", True, "")
        sHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True, "")
        sScreen = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")
        sVintage = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True, "")
        sUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        ' For field service units the replacement item answer takes the place of the unit type.
        ' This feeds the "Sash Only" test further down.
        If CSSharedFunctions.CC_IsFieldService(oWindow) Then
            sUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True, "")
        End If
        bUseAltParts = False
        bVistaLuxe2Core = IsVistaLuxe2Core(oWindow)
        oExtColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        oIntColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
        ' Colour code, abbreviation and QA value come from the exterior frame colour and go onto
        ' the nosing. The interior finish becomes the default stop colour.
        sColorCode = oExtColorInfo.ColorCode
        sColorAbbreviation = oExtColorInfo.ColorAbbreviation
        sColorQA = oExtColorInfo.Color_QA
        sIntFinish = oIntColorInfo.ColorFinish
        sExtFinish = oExtColorInfo.ColorFinish
        bMarvelOperator = False
        ' Either the electronic operator hardware or the matching square stop profile turns on the
        ' Marvel layout. That layout adds a two-piece operator cover at the sill, changes stop
        ' sill cuts and offsets, and counts connection barbs.
        If sHardware = "Marvel Electronic Operator" Or sStopProfile = "Square (Match Marvel Operator)" Then
            bMarvelOperator = True
        End If
        bFieldMull = False
        bFactoryMull = False
        ' Collects the mulls on all four sides. Any single field or factory mull sets the
        ' corresponding flag, and both flags can be true at once.
        oMulls = New MullList
        oMulls.AddRange(oWindow.TopMulls)
        oMulls.AddRange(oWindow.BottomMulls)
        oMulls.AddRange(oWindow.LeftMulls)
        oMulls.AddRange(oWindow.RightMulls)
        For Each oMull In oMulls
            If oMull.MullType = MullTypes.Field Then
                bFieldMull = True
            End If
            If oMull.MullType = MullTypes.Factory Then
                bFactoryMull = True
            End If
        Next
        iBarbQty = 0
        oSegs = CSSharedFunctions.RotateCompSegments(oSegs)
        sPartNumber = ""
        sPartName = ""
        sDescription = ""
        sngLength = 0
        ' Each segment produces its own set of parts. The width and offset locals are reset here
        ' and again after the nosing because the stop logic reads them.
        For Each oSeg In oSegs
            sOrientation = oSeg.Orientation.ToString()
            oSettings = Nothing
            sngSillWidth = 0
            sngLeftWidth = 0
            sngRightWidth = 0
            sngSillOffset = 0
            sngLeftOffset = 0
            sngHeadOffset = 0
            sngRightOffset = 0
            sPartName = "Sub Frame"
            sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "", sOrientation, False)
            ' VistaLuxe 2 core uses fixed 0.875 settings with only the floor offset on the sill,
            ' plus a rounding-group instruction. The older core gets its four offsets by reference
            ' from GetVistaLuxeCorePartOffsets_Old, and the floor offset is added to the sill
            ' offset.
            If bVistaLuxe2Core Then
                sPartNumber = "B5335"
                oInstructions.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", CStr(GetVistaLuxeSuperSawFrameAdd(oWindow, oSeg))))
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.875, 0.875, 0.875, 0.875, sngFloorOffset, 0, 0, 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oSettings)
            Else
                sPartNumber = "B5333"
                GetVistaLuxeCorePartOffsets_Old(oWindow, sngSillOffset, sngLeftOffset, sngHeadOffset, sngRightOffset)
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.875, 0.875, 0.875, 0.875, sngSillOffset + sngFloorOffset, sngLeftOffset, sngHeadOffset, sngRightOffset, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oSettings)
            End If
            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sPartNumber, "Vinyl Extrusion", sPartName, 0, oSettings, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructions)
            sPartName = "Exterior Nosing"
            sPartNumber = "BU123"
            ' Both named frame styles switch to the alternate nosing part number; every other
            ' style keeps the default.
            If sFrameStyle = "Accent Plus" Or sFrameStyle = "Accent 2.0" Then
                sPartNumber = "BU124"
            End If
            sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", sExtColor, sOrientation, False)
            oInstructions.Add(New MultilevelBomInstruction("Color", sExtColor))
            oInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
            oInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sColorCode))
            oInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbreviation))
            oInstructions.Add(New MultilevelBomInstruction("Color_QA", sColorQA))
            If bVistaLuxe2Core Then
                oInstructions.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", CStr(GetVistaLuxeSuperSawFrameAdd(oWindow, oSeg))))
            End If
            ' The nosing uses 1.5625 on all four sides, and only the floor offset shifts the sill.
            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1.5625, 1.5625, 1.5625, 1.5625, 0 + sngFloorOffset, 0, 0, 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oSettings)
            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sPartNumber, "Aluminum Extrusion", sPartName, 0, oSettings, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructions)
            sngSillWidth = 0
            sngLeftWidth = 0
            sngRightWidth = 0
            sngSillOffset = 0
            sngLeftOffset = 0
            sngHeadOffset = 0
            sngRightOffset = 0
            ' Placeholder part number. It stays in effect if no branch below assigns one, for
            ' example an Interior Stop for an orientation other than Head, LeftSide or RightSide.
            sPartNumber = "9999"
            sSuffix = ""
            oTargetAssembly = oAssembly
            sStopColor = sIntFinish
            ' With single hinging, a sash-only unit of either listed vintage and an existing
            ' Unit/Sash sub-BOM, the stop parts go into the sash assembly and take the sash
            ' interior colour. The AndAlso chain keeps the sub-BOM lookups from running when the
            ' earlier tests fail.
            If sHinging = "S" And sUnitType = "Sash Only" And (sVintage = "Pre-#614" Or sVintage = "Pre-#315") AndAlso oWindow.MultiLevelBOM("Unit") IsNot Nothing AndAlso oWindow.MultiLevelBOM("Unit")("Sash") IsNot Nothing Then
                oTargetAssembly = oWindow.MultiLevelBOM("Unit")("Sash")
                sStopColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True).ColorFinish
            End If
            ' The Marvel sill gets a bottom-half cover created immediately. The branch then only
            ' prepares the upper cover's name, number and settings, which is created by the shared
            ' code after this If block.
            If bMarvelOperator And sOrientation = "Sill" Then
                sPartName = "Operator Cover (Bottom Half)"
                sPartNumber = "2109"
                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, sIntSpecies, "", sOrientation, False)
                oInstructions.Add(New MultilevelBomInstruction("Color", sStopColor))
                oInstructions.Add(New MultilevelBomInstruction("Interior Species", sIntSpecies))
                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Stops/Operator Cover"))
                ' The placement flag follows a fixed priority: ship loose when targeting the sash,
                ' else a field mull flag, else a factory mull flag, else nothing.
                If sHinging = "S" Then
                    If oTargetAssembly.Name = "Sash" Then
                        oInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                    ElseIf bFieldMull Then
                        oInstructions.Add(New MultilevelBomInstruction("Flag for Mull", "Field"))
                    ElseIf bFactoryMull Then
                        oInstructions.Add(New MultilevelBomInstruction("Flag for Mull", "Factory"))
                    End If
                End If
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1.0625, 0, 0, 0, -0.875 + sngFloorOffset, -0.875, -0.875, -0.875, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oSettings)
                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sPartNumber, "Wood Part", sPartName, 0, oSettings, oWindow, oTargetAssembly, oSegs, oSeg, oInstructions)
                sPartName = "Operator Cover"
                sPartNumber = "2108"
                If sHinging = "S" Then
                    sPartNumber = "2110"
                End If
                ' The upper cover sits 1.9375 below the floor reference, against 0.875 for the
                ' bottom half. Its part number depends only on whether hinging is "S".
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1, 0, 0, 0, -1.9375 + sngFloorOffset, -0.875, -0.875, -0.875, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oSettings)
            ElseIf sHinging = "S" Then
                sPartName = "Interior Stop Cover"
                sPartNumber = "4221"
                If sVintage = "Pre-#614" Then
                    sPartNumber = "4225"
                End If
                If bMarvelOperator Then
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0.71875, 0.71875, 0.71875, -2.84375 + sngFloorOffset, -0.875, -0.875, -0.875, "", "", "", "SD", "", "", "", "", "", "", "SL", "", "", "", oSettings)
                Else
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.71875, 0.71875, 0.71875, 0.71875, -0.875 + sngFloorOffset, -0.875, -0.875, -0.875, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSettings)
                End If
            ElseIf sOrientation = "Sill" Then
                sPartName = "Operator Cover"
                sPartNumber = "4216"
                If bUseAltParts Then
                    sPartNumber = "4175"
                End If
                If CSSharedFunctions.CC_IsEvoOperatorKit(oWindow) Then
                    oInstructions.Add(New MultilevelBomInstruction("Evo Operator Kit", "True"))
                    oInstructions.Add(New MultilevelBomInstruction("Loose Evo Operator Cover", "True"))
                End If
                oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Stops/Operator Cover"))
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1.375, 0, 0, 0, -0.875 + sngFloorOffset, -1.5625, -1.5625, -1.5625, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSettings)
                ' The hinging suffix is appended to the part name when the description is built
                ' after this If block; other hinging values leave it empty.
                Select Case sHinging
                    Case "L"
                        sSuffix = " (Left Hinging)"
                    Case "R"
                        sSuffix = " (Right Hinging)"
                    Case "V"
                        sSuffix = " (Venting)"
                End Select
            Else
                ' Interior stops start with 0.78125 widths and an SD sill cut. Marvel changes the
                ' sill to width 0, offset -2.84375 and an SL cut.
                sPartName = "Interior Stop"
                sSillCut = "SD"
                sngSillWidth = 0.78125
                sngLeftWidth = 0.78125
                sngRightWidth = 0.78125
                sngSillOffset = -0.875
                If bMarvelOperator Then
                    sSillCut = "SL"
                    sngSillWidth = 0
                    sngSillOffset = -2.84375
                End If
                Select Case sOrientation
                    Case "Head"
                        ' At the head, the no-screen answer picks a different stop part, and the
                        ' left and right widths narrow to 0.6875.
                        If sScreen = "No Screen - No Prep" Then
                            If bUseAltParts Then
                                sPartNumber = "4187"
                            Else
                                sPartNumber = "4217"
                            End If
                        ElseIf bUseAltParts Then
                            sPartNumber = "4174"
                        Else
                            sPartNumber = "4215"
                        End If
                        sngLeftWidth = 0.6875
                        sngRightWidth = 0.6875
                    Case "LeftSide", "RightSide"
                        If bUseAltParts Then
                            sPartNumber = "4173"
                        Else
                            sPartNumber = "4214"
                        End If
                        ' The lock suffix goes on the jamb opposite the hinge. For example, L
                        ' hinging on RightSide gives "(Lock)", and with Marvel this becomes "
                        ' (Lock)(Marvel)" once the leading space is added.
                        Select Case sHinging
                            Case "L"
                                If sOrientation = "RightSide" Then
                                    sSuffix = "(Lock)"
                                End If
                            Case "R"
                                If sOrientation = "LeftSide" Then
                                    sSuffix = "(Lock)"
                                End If
                            Case "V"
                                sSuffix = "(Venting)"
                        End Select
                        If bMarvelOperator Then
                            sSuffix &= "(Marvel)"
                        End If
                        If sSuffix <> "" Then
                            sSuffix = " " & sSuffix
                        End If
                End Select
                ' Widths and offsets are passed in sill, left, head, right order, matching the
                ' locals used here. The head width is fixed at 0.78125 and the sill offset
                ' includes the floor offset.
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(sngSillWidth, sngLeftWidth, 0.78125, sngRightWidth, sngSillOffset + sngFloorOffset, -0.875, -0.875, -0.875, "", "", "", "SD", "", "", "", "", "", "", sSillCut, "", "", "", oSettings)
            End If
            ' Shared creation for whichever stop or cover the branches above prepared. The suffix
            ' is applied only here, and the interior species and stop colour are used.
            sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName & sSuffix, sIntSpecies, "", sOrientation, False)
            oInstructions.Add(New MultilevelBomInstruction("Color", sStopColor))
            oInstructions.Add(New MultilevelBomInstruction("Frame Species", sFrameSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Interior Species", sIntSpecies))
            oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Stops/Operator Cover"))
            If sHinging = "S" Then
                If oTargetAssembly.Name = "Sash" Then
                    oInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                ElseIf bFieldMull Then
                    oInstructions.Add(New MultilevelBomInstruction("Flag for Mull", "Field"))
                ElseIf bFactoryMull Then
                    oInstructions.Add(New MultilevelBomInstruction("Flag for Mull", "Factory"))
                End If
            End If
            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sPartNumber, "Wood Part", sPartName, 0, oSettings, oCommon.Windows(0), oTargetAssembly, oSegs, oSeg, oInstructions)
            ' An Evo kit sill adds two identical 2-inch jig parts and one instructions line. Each
            ' jig is fetched as the last part of oAssembly right after creation so its cut-length
            ' instructions can be attached.
            If CSSharedFunctions.CC_IsEvoOperatorKit(oWindow) And sOrientation = "Sill" Then
                sPartNumber = "4216"
                oInstructions.Add(New MultilevelBomInstruction("Evo Operator Kit", "True"))
                oInstructions.Add(New MultilevelBomInstruction("Loose Evo Operator Cover", "True"))
                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, sIntSpecies, "", "", False)
                oInstructions.Add(New MultilevelBomInstruction("Color", "Unfinished"))
                oInstructions.Add(New MultilevelBomInstruction("Interior Species", "Pine"))
                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Stops/Operator Cover"))
                CSSharedFunctions.CreatePartGeoBOM_CreatePart("EVO Kit Jig w/Connection Barb", "EvoKitJig", "Hardware", sPartName, 0, oSettings, oCommon.Windows(0), oTargetAssembly, oSegs, oSeg, oInstructions)
                oJigPart1 = oAssembly.Parts(oAssembly.Parts.Count - 1)
                AddNewPartInstruction(oJigPart1, "Cut Length", CStr(2))
                AddNewPartInstruction(oJigPart1, "Cut Length (Fractional Inches)", "2""")
                oInstructions.Add(New MultilevelBomInstruction("Evo Operator Kit", "True"))
                oInstructions.Add(New MultilevelBomInstruction("Loose Evo Operator Cover", "True"))
                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, sIntSpecies, "", "", False)
                oInstructions.Add(New MultilevelBomInstruction("Color", "Unfinished"))
                oInstructions.Add(New MultilevelBomInstruction("Interior Species", "Pine"))
                oInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                CSSharedFunctions.CreatePartGeoBOM_CreatePart("EVO Kit Jig w/Connection Barb", "EvoKitJig", "Hardware", sPartName, 0, oSettings, oCommon.Windows(0), oTargetAssembly, oSegs, oSeg, oInstructions)
                oJigPart2 = oAssembly.Parts(oAssembly.Parts.Count - 1)
                AddNewPartInstruction(oJigPart2, "Cut Length", CStr(2))
                AddNewPartInstruction(oJigPart2, "Cut Length (Fractional Inches)", "2""")
                oInstructions.Add(New MultilevelBomInstruction("Evo Operator Kit", "True"))
                CreatePartByLookup(oAssembly, "Instructions", "BLB", "INSTRUCTIONS", "Evo Opeator Instructions", 1, "", "Instructions", sSequenceCode, oInstructions, Nothing)
            End If
            ' Barbs are counted only on a Marvel sill, from the segment length passed to
            ' GetVistaLuxeConnectionBarbQuantity.
            If bMarvelOperator And sOrientation = "Sill" Then
                sngLength = oSeg.CompLength
                If sOrientation.Contains("Side") Then
                    sngLength += sngFloorOffset
                End If
                iBarbQty += GetVistaLuxeConnectionBarbQuantity(sngLength)
            End If
            ' Any hinging other than "S" gets black sub frame weatherstrip cut 1.453125 shorter
            ' than the segment. For example, a 40-inch segment gives 38.546875, and a side with a
            ' floor offset of -1 gives 37.546875.
            If sHinging <> "S" Then
                sPartNumber = "B5825"
                sPartName = "Sub Frame Weatherstrip"
                sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "Black", sOrientation, False)
                sngLength = oSeg.CompLength - 1.453125
                If sOrientation.Contains("Side") Then
                    sngLength += sngFloorOffset
                End If
                oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(sngLength)))
                CreatePartByLookup(oAssembly, "Weatherstrip", sPartNumber, sPartNumber, sDescription, 1, "", sPartName, sSequenceCode, oInstructions, Nothing)
            End If
            ' The sill gets either a threshold or the separate sill routine. The threshold is
            ' added only when GetAlignedAtSillPartInfo reports aligned windows.
            If sOrientation = "Sill" Then
                If sngFloorOffset = 0 Then
                    oAlignedWindows = New WindowList
                    oLeftMull = Nothing
                    oRightMull = Nothing
                    bLeftAligned = False
                    bRightAligned = False
                    GetAlignedAtSillPartInfo(oWindow, "Threshold", oAlignedWindows, oLeftMull, oRightMull, bLeftAligned, bRightAligned)
                    If oAlignedWindows.Count > 0 Then
                        sngSillWidth = 0
                        sngLeftWidth = 0
                        sngRightWidth = 0
                        sngSillOffset = 0
                        sngLeftOffset = 0
                        sngHeadOffset = 0
                        sngRightOffset = 0
                        sThresholdSpecies = sIntSpecies
                        ' Fir, pine or oak interiors produce an oak threshold; any other species
                        ' is used as is.
                        If sIntSpecies.Contains("Fir") Or sIntSpecies.Contains("Pine") Or sIntSpecies = "Oak" Then
                            sThresholdSpecies = "Oak"
                        Else
                            sThresholdSpecies = sIntSpecies
                        End If
                        sPartName = "Threshold"
                        sPartNumber = "2603"
                        sDescription = CSSharedFunctions.BOM_CreatePartDescription(sPartName & "(Modified)", sThresholdSpecies, "", sOrientation, False)
                        oInstructions.Add(New MultilevelBomInstruction("Species", sThresholdSpecies))
                        oInstructions.Add(New MultilevelBomInstruction("Color", sIntFinish))
                        ' The threshold ships loose when the wrapping's Jambs Applied answer is
                        ' "No".
                        If CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jambs Applied", True, "") = "No" Then
                            oInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))
                        End If
                        ' Each threshold end defaults to -0.875. Next to a mull whose casing info
                        ' starts with "Basic", it extends by half the mull width when aligned (a
                        ' 1.5-inch mull gives 0.75) and sits at 0 otherwise.
                        sngLeftOffset = -0.875
                        sngRightOffset = -0.875
                        If oLeftMull IsNot Nothing AndAlso dictMullCasing.ContainsKey(oLeftMull) AndAlso dictMullCasing(oLeftMull).ToString().StartsWith("Basic") Then
                            If bLeftAligned Then
                                sngLeftOffset = oLeftMull.Width / 2
                            Else
                                sngLeftOffset = 0
                            End If
                        End If
                        If oRightMull IsNot Nothing AndAlso dictMullCasing.ContainsKey(oRightMull) AndAlso dictMullCasing(oRightMull).ToString().StartsWith("Basic") Then
                            If bRightAligned Then
                                sngRightOffset = oRightMull.Width / 2
                            Else
                                sngRightOffset = 0
                            End If
                        End If
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.625, 0, 0, 0, -0.875 + sngFloorOffset, sngLeftOffset, 0, sngRightOffset, "", "", "", "", "", "", "", "", "", "SL", "SL", "", "", "", oSettings)
                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sPartNumber, "Wood Part", sPartName, 0, oSettings, oWindow, oAssembly, oSegs, oSeg, oInstructions)
                    End If
                Else
                    CreateBOMParts_VistaLuxe_Sill(oWindow, oAssembly, oSegs, oSeg)
                End If
            End If
        Next
        ' A single barb line is added after the loop. Normally it uses the accumulated quantity at
        ' a 2-inch cut; with an Evo kit it becomes one barb cut to the window width.
        If iBarbQty > 0 Then
            sngLength = 2
            If CSSharedFunctions.CC_IsEvoOperatorKit(oWindow) Then
                oInstructions.Add(New MultilevelBomInstruction("Evo Operator Kit", "True"))
                sngLength = oWindow.Width
                iBarbQty = 1
            End If
            oInstructions.Add(New MultilevelBomInstruction("Cut Length", CStr(sngLength)))
            CreatePartByLookup(oAssembly, "Vinyl Component", "B5211", "B5211", "Connection Barb", iBarbQty, "", "Connection Barb", sSequenceCode, oInstructions, Nothing)
        End If
        ' The core instructions are appended after all parts. The sort runs last so every part
        ' added above is included.
        AddVistaLuxeCoreInstructions(oWindow, oAssembly)
        oAssembly.Parts.Sort()
    End Sub

#End Region

End Class
