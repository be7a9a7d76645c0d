' Builds the frame part of a casement or awning window's bill of materials. It first reads the
' finish, model, hinging and product-name answers and finds the mulled frame group that holds this
' window. The group's first window then allocates mull posts and emits the vinyl frame extrusions
' across the whole group. Each window then emits its own interior stops, wood cover receptors and
' fixed-sash clips per segment. Last, non-frame parts already placed in oAssembly are copied into
' "Frame Cut Parts", clip and "Interior Stop" sub-assemblies, so that regrouping must run after
' all parts exist.
Imports System.Collections.Generic
Imports WeltaRia.Utilities
Imports ZALDETIA.Naming.Provider
Imports WeltaRia.Calculator
Imports WeltaRia.DBMaintenance
Imports System.Math
Imports TormeVex
Imports ZALDETIA.Services.DB

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary
#Region "Forgent"
    ''' <summary>
    ''' Adds frame parts for one window to oAssembly, or to a mull post BOM found in the group's
    ''' first window; oSegs are this window's own segments, walked as a closed loop.
    ''' </summary>
    Private Sub CreateBOMParts_Forgent_CasementAwning_Frame(ByVal oWindow As AWindow, ByVal oAssembly As MultiLevelBom, ByVal oSegs As CompSegment())
        Dim bIsOnDevserver As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(oWindow)
        ' The window's parent is cast to VSACommon so later lookups such as the frame sequence
        ' code can use it.
        Dim oCommon As VSACommon = CType(oWindow.ParentCommon, VSACommon)

#Region "Declarations"
        Dim sFramePocketHemStyle As String
        Dim strDascription As String
        Dim sPartDescription As String
        Dim sPartNamingPartLookup As String
        Dim sPartModelId As String
        Dim sGlassThickness As String
        Dim sFilmApplication As String
        Dim sInteriorSpeciesColorFinish As String
        Const sFrameCutParts As String = "Frame Cut Parts"
        Const sClip As String = "Fixed Sash Clip Frame"
        Dim sFrameMaterial As String
        Dim sHiding As String
        Dim bIsPicture As Boolean
        Dim sConfigProductName As String
        Dim FrameGroups As FrameGroupCollection
        ' The window's "Unit" BOM; the first narrow mull connection type found below is recorded
        ' on it as an instruction.
        Dim oRoomAssembly As MultiLevelBom = oWindow.MultiLevelBOM("Unit")

#End Region

        sFrameMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oCommon.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        ' The Unit/Model answer decides the branches later: containing "Wood" changes the product
        ' name, and containing "Glastra/Wood" switches interior stops to wood parts.
        sInteriorSpeciesColorFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        Dim sInteriorFinishInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
        Dim sExteriorFinishInfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        ' Exterior finish, interior color and interior finish are pulled out as plain strings; the
        ' interior pair builds the wood product name.
        Dim sExteriorFinish As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Finish
        Dim sInteriorColor As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Color
        Dim sInteriorSpeciesFinish As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Finish
        ' The raw hinging code is kept here; "S" is tested directly below, while a spelled-out
        ' copy goes into part instructions.
        sHiding = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        sGlassThickness = ""
        ' Film color for the vinyl frame extrusions, resolved from both finishes with the "Film |
        ' Base Color | Film" pattern.
        sFilmApplication = CreateBOMParts_ForgentColor_LookUp(sExteriorFinishInfo, sInteriorFinishInfo, "Film | Base Color | Film")
        sConfigProductName = ""

        ' Wood models name the product from interior color and finish, e.g. color "White" and
        ' finish "Stain" give "White Stain"; other models use the "Base Color | Film" lookup
        ' instead.
        If sInteriorSpeciesColorFinish.Contains("Wood") Then
            sConfigProductName = sInteriorColor & " " & sInteriorSpeciesFinish
        Else
            sConfigProductName = CreateBOMParts_ForgentColor_LookUp(sExteriorFinishInfo, sInteriorFinishInfo, "Base Color | Film")
        End If

        bIsPicture = False
        ' A window counts as a picture unit whenever its returned product name contains "Picture";
        ' picture units are handled like stationary ones for stops and clips.
        Dim sPictureWindow As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        If sPictureWindow.Contains("Picture") Then bIsPicture = True

        ' These start empty so that a window outside any frame group falls through to the
        ' single-window case below.
        Dim VinylAllocate_MulledWindows As New WindowList
        Dim VinylAllocate_Mulls As New MullList
        Dim VinylAllocate_WindowOne As MultiLevelBom = Nothing
        FrameGroups = CSSharedFunctions.GetCommonFrameGroups(oWindow)
        If FrameGroups IsNot Nothing AndAlso FrameGroups.Count > 0 Then
            For Each frmGroup As FrameGroup In FrameGroups
                ' Only the first group holding this window is used. The first window in the group
                ' is the anchor: it uses its own assembly, while other windows point at the
                ' anchor's Unit/Frame BOM so mull posts are looked up where the anchor placed
                ' them.
                If frmGroup.WIDs.Contains(oWindow) Then
                    VinylAllocate_MulledWindows = frmGroup.WIDs
                    VinylAllocate_Mulls = frmGroup.Mulls
                    If oWindow Is frmGroup.WIDs(0) Then
                        VinylAllocate_WindowOne = oAssembly
                    Else
                        If frmGroup.WIDs(0).MultiLevelBOM("Unit") IsNot Nothing AndAlso frmGroup.WIDs(0).MultiLevelBOM("Unit")("Frame") IsNot Nothing Then
                            VinylAllocate_WindowOne = frmGroup.WIDs(0).MultiLevelBOM("Unit")("Frame")
                        End If
                    End If
                    Exit For
                End If
            Next
        End If
        ' An unmulled window forms a group of one and is its own anchor.
        If VinylAllocate_MulledWindows.Count = 0 Then
            VinylAllocate_MulledWindows.Add(oWindow)
            VinylAllocate_WindowOne = oAssembly
        End If
        Dim allVisIndFG As String = ""
        ' Visual indicators are joined with ", " and the trailing separator is trimmed, e.g.
        ' windows "A" and "B" give "A, B, " and then "A, B".
        For Each win As AWindow In VinylAllocate_MulledWindows
            allVisIndFG = allVisIndFG & win.VisualIndicator & ", "
        Next

        If allVisIndFG.EndsWith(", ") Then allVisIndFG = allVisIndFG.Remove(allVisIndFG.Length - 2, 2)

        'Mulled Allocate Post Parts
        If VinylAllocate_Mulls.Count > 0 Then
            ' Mull post parts are allocated only by the group's first window, so they are added
            ' once per group and not once per mulled window.
            If oWindow Is VinylAllocate_MulledWindows(0) Then
                VinylAllocateMullPostParts_Forgent(oWindow, oAssembly, VinylAllocate_Mulls, VinylAllocate_MulledWindows)
            End If
        End If

        oSegs = CSSharedFunctions.RotateCompSegments(oSegs)

        ' One instruction list and one CompSettings object are shared by every part created below;
        ' each part appends its instructions to oFrameData before its create call.
        Dim oFrameData As New MultilevelBomInstructionList
        sPartDescription = ""
        sPartNamingPartLookup = ""
        sPartModelId = ""
        strDascription = ""
        Dim oCompSettings As New CompSettings
        Dim dInstCutLength As Single = 0.0F
        Dim dInstQty As Single = 0.0F

        'Casement_Frame
        sFramePocketHemStyle = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", CType(oWindow.ParentCommon, VSACommon), oWindow)

        ' Frame extrusions are built once per group from the anchor window, using the combined
        ' configuration segments of all mulled windows.
        If oWindow Is VinylAllocate_MulledWindows(0) Then
            Dim oConfigFrameMainFrame As CompSegment() = CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(VinylAllocate_MulledWindows, False, False, True)
            If oConfigFrameMainFrame IsNot Nothing Then
                oConfigFrameMainFrame = CSSharedFunctions.RotateCompSegments(oConfigFrameMainFrame)
                For iSeg As Integer = 0 To oConfigFrameMainFrame.Length - 1
                    Dim oSegB As CompSegment = oConfigFrameMainFrame(iSeg)
                    Dim sSegBOrientation As String = oSegB.Orientation.ToString

                    ' Neighbour indices wrap around the loop of segments, e.g. with 4 segments
                    ' index 0 has back neighbour 3 and index 3 has forward neighbour 0.
                    Dim iSegBBack As Integer = iSeg - 1
                    If iSegBBack < 0 Then iSegBBack = oConfigFrameMainFrame.Length - 1

                    Dim oSegBBack As CompSegment = oConfigFrameMainFrame(iSegBBack)
                    Dim sSegBBackOrientation As String = oSegBBack.Orientation.ToString

                    Dim iSegBForward As Integer = iSeg + 1
                    If iSegBForward > oConfigFrameMainFrame.Length - 1 Then iSegBForward = 0

                    Dim oSegBForward As CompSegment = oConfigFrameMainFrame(iSegBForward)
                    Dim sSegBForwardOrientation As String = oSegBForward.Orientation.ToString

                    Dim dCutWBack As Single = 0.0F
                    Dim dCutWForward As Single = 0.0F
                    Dim dCutHBack As Single = 0.0F
                    Dim dCutHForward As Single = 0.0F

                    Dim dInstGapDeductFront As Single = 0.0F
                    Dim dInstGapDeductBack As Single = 0.0F
                    Dim dInstGapDeductForward As Single = 0.0F

                    Dim dInstGapFront As Single = 0.0F
                    Dim dInstGapBack As Single = 0.0F
                    Dim dInstGapForward As Single = 0.0F

                    Dim dCutWFront As Single = 0.0F

                    Dim sSegBOrienationHorVert As String = ""

                    ' Head and sill are horizontal, the sides vertical; any other orientation
                    ' leaves the value empty.
                    Select Case sSegBOrientation
                        Case "Head", "Sill"
                            sSegBOrienationHorVert = "Horizontal"
                        Case "LeftSide", "RightSide"
                            sSegBOrienationHorVert = "Vertical"
                    End Select

                    sPartDescription = "Frame"
                    sPartModelId = "MW002"
                    ' The frame description uses the film color and this segment's orientation.
                    strDascription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, "", sFilmApplication, sSegBOrientation, False)

                    ' Every frame side gets a 0.125 deduction at the back and forward ends plus
                    ' 0.125 front and back gaps.
                    dInstGapDeductBack = 0.125F
                    dInstGapDeductForward = 0.125F
                    dInstGapFront = 0.125F
                    dInstGapBack = 0.125F

                    oFrameData.Add(New MultilevelBomInstruction("Color", sFilmApplication))

                    oFrameData.Add(New MultilevelBomInstruction("Orientation", sSegBOrienationHorVert))

                    ' The four leading values are the same 1.189 on every side, unlike the stop
                    ' parts, which pass zeros there.
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1.189F, 1.189F, 1.189F, 1.189F, dInstGapDeductBack, dInstGapDeductForward, dInstGapFront, dInstGapBack, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
                    ' Frame extrusions always attach to oAssembly, sized against the configuration
                    ' segment loop and the current segment.
                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(strDascription, sPartModelId, "Vinyl Extrusion", sPartDescription, 0.0F, oCompSettings, oWindow, oAssembly, oConfigFrameMainFrame, oSegB, oFrameData)
                Next iSeg
            End If
        End If

        Dim hinge2 As String = sHiding
#Region "Right Hung or Left Hung or Stationary"
        ' Hinging codes are spelled out for the part instructions; any other code passes through
        ' unchanged.
        Select Case hinge2
            Case "L" : hinge2 = "Left"
            Case "R" : hinge2 = "Right"
            Case "S" : hinge2 = "Stationary"
            Case "V" : hinge2 = "Venting"
        End Select
#End Region

        If oSegs IsNot Nothing Then
            oSegs = CSSharedFunctions.RotateCompSegments(oSegs)
            For iIndex As Integer = 0 To oSegs.Length - 1
                Dim oSegB As CompSegment = oSegs(iIndex)
                Dim sSegBOrientation As String = oSegB.Orientation.ToString

                Dim iSegBBack As Integer = iIndex - 1
                If iSegBBack < 0 Then iSegBBack = oSegs.Length - 1

                Dim oSegBBack As CompSegment = oSegs(iSegBBack)
                Dim sSegBBackOrientation As String = oSegBBack.Orientation.ToString

                Dim iSegBForward As Integer = iIndex + 1
                If iSegBForward > oSegs.Length - 1 Then iSegBForward = 0

                Dim oSegBForward As CompSegment = oSegs(iSegBForward)
                Dim sSegBForwardOrientation As String = oSegBForward.Orientation.ToString

                Dim dCutWBack As Single = 0.0F
                Dim dCutWForward As Single = 0.0F
                Dim dCutHBack As Single = 0.0F
                Dim dCutHForward As Single = 0.0F

                Dim dInstGapDeductFront As Single = 0.0F
                Dim dInstGapDeductBack As Single = 0.0F
                Dim dInstGapDeductForward As Single = 0.0F

                Dim dInstGapFront As Single = 0.0F
                Dim dInstGapBack As Single = 0.0F
                Dim dInstGapForward As Single = 0.0F

                Dim dCutWFront As Single = 0.0F

                Dim iSquareTest As Object
                Dim dMullConnectionTypeIndentLeft As Single = 0.0F
                Dim dMullConnectionTypeIndentRight As Single = 0.0F

                ' Left sides get a right indent of 5 and right sides a left indent of 5; head and
                ' sill get none.
                iSquareTest = 5

                If sSegBOrientation = "LeftSide" Then
                    dMullConnectionTypeIndentRight = iSquareTest
                    dMullConnectionTypeIndentLeft = 0.0F
                ElseIf sSegBOrientation = "RightSide" Then
                    dMullConnectionTypeIndentRight = 0.0F
                    dMullConnectionTypeIndentLeft = iSquareTest
                Else
                    dMullConnectionTypeIndentRight = 0.0F
                    dMullConnectionTypeIndentLeft = 0.0F
                End If

                ' Scans the anchor's BOM for mull posts. bMullTypeNarrow becomes true when any
                ' post has a "Narrow" connection type, whichever side it is on.
                Dim bMullTypeNarrow As Boolean = False
                Dim oClosestMull As MultiLevelBom = Nothing
                For Each oBom As MultiLevelBom In VinylAllocate_WindowOne
                    If oBom.Name.Contains("Mull Post") Then
                        Dim sMullPostType As String = GetInstructionValues(oBom.Instructions("Mull Connection Type"))
                        If sMullPostType.Contains("Narrow") Then
                            bMullTypeNarrow = True
                            ' A post is matched to this side when one of the window's mulls on
                            ' that side has a visual indicator starting with the post's
                            ' orientation indicator plus ":", e.g. indicator "M1" matches mull
                            ' "M1:2". The loop does not stop at a match, so the last matching post
                            ' wins.
                            Dim sConfigMullDirection As String = GetInstructionValues(oBom.Instructions("Mull Orientation Indicator"))
                            Select Case sSegBOrientation
                                Case "LeftSide"
                                    For Each oMull As Mull In oWindow.LeftMulls
                                        If oMull.VisualIndicator.StartsWith(sConfigMullDirection & ":") Then
                                            oClosestMull = oBom
                                            Exit For
                                        End If
                                    Next
                                Case "RightSide"
                                    For Each oMull As Mull In oWindow.RightMulls
                                        If oMull.VisualIndicator.StartsWith(sConfigMullDirection & ":") Then
                                            oClosestMull = oBom
                                            Exit For
                                        End If
                                    Next
                            End Select

                            If bMullTypeNarrow = True Then
                                ' The connection type is written to the Unit BOM only when absent,
                                ' so the first narrow post found sets it.
                                If oRoomAssembly.Instructions("Mull Connection Type") Is Nothing Then
                                    AddNewAssembyInstruction(oRoomAssembly, "Mull Connection Type", sMullPostType)
                                End If
                            End If
                        End If
                    End If
                Next
                ' Without a matching mull post, the segment's parts go to this window's own
                ' assembly.
                If oClosestMull Is Nothing Then oClosestMull = oAssembly

                Dim sSegBOrienationHorVert As String = ""
                Select Case sSegBOrientation
                    Case "Head", "Sill"
                        sSegBOrienationHorVert = "Horizontal"
                    Case "LeftSide", "RightSide"
                        sSegBOrienationHorVert = "Vertical"
                End Select

                Dim sFramePartDescriptor As String = ""
                If sInteriorSpeciesColorFinish.Contains("Glastra/Wood") Then
                    sFramePartDescriptor = sInteriorSpeciesFinish
                Else
                    sFramePartDescriptor = sConfigProductName
                End If

                ' Glastra/Wood models get a wood interior stop plus a vinyl wood cover receptor;
                ' other models get a vinyl stop only.
                If sInteriorSpeciesColorFinish.Contains("Glastra/Wood") Then
                    sPartDescription = "Interior Stop"
                    sPartNamingPartLookup = "Wood Part"
                    ' For operating sashes, head and sill stops lose 2.125 at each end, or 2.0
                    ' beside a narrow mull, and sides lose 1.189 at each end.
                    If bIsPicture = False AndAlso sHiding <> "S" Then
                        Select Case sSegBOrientation
                            Case "Head"
                                sPartModelId = "4234"
                                If bMullTypeNarrow = True Then
                                    dInstGapDeductForward = -2.0F
                                    dInstGapBack = -2.0F
                                Else
                                    dInstGapDeductForward = -2.125F
                                    dInstGapBack = -2.125F
                                End If
                            Case "RightSide", "LeftSide"
                                sPartModelId = "4236"
                                dInstGapDeductBack = -1.189F
                                dInstGapFront = -1.189F
                            Case "Sill"
                                sPartModelId = "4235"
                                If bMullTypeNarrow = True Then
                                    dInstGapDeductForward = -2.0F
                                    dInstGapBack = -2.0F
                                Else
                                    dInstGapDeductForward = -2.125F
                                    dInstGapBack = -2.125F
                                End If
                        End Select
                    ElseIf bIsPicture = True OrElse sHiding = "S" Then
                        sPartModelId = "4236"
                        If bMullTypeNarrow = True Then
                            dInstGapDeductForward = -2.0F
                            dInstGapBack = -2.0F
                        Else
                            dInstGapDeductBack = -1.1875F
                            dInstGapDeductForward = -2.125F
                            dInstGapFront = -1.1875F
                            dInstGapBack = -2.125F
                        End If
                    End If

                    oFrameData.Add(New MultilevelBomInstruction("Color", sConfigProductName))

                    ' Wood stops are always marked with the species "Pine".
                    oFrameData.Add(New MultilevelBomInstruction("Species", "Pine"))
                    oFrameData.Add(New MultilevelBomInstruction("Orientation", sSegBOrienationHorVert))
                    oFrameData.Add(New MultilevelBomInstruction("Hinging", hinge2))

                    strDascription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, "", sConfigProductName, sSegBOrientation, False)
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.0F, 0.0F, 0.0F, 0.0F, dInstGapDeductBack, dInstGapDeductForward, dInstGapFront, dInstGapBack, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSettings)
                    ' The stop is attached to oClosestMull, so a stop next to a matched narrow
                    ' mull post lands in that post's BOM.
                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(strDascription, sPartModelId, "Wood Part", sPartDescription, 0.0F, oCompSettings, oWindow, oClosestMull, oSegs, oSegB, oFrameData)

                    ' The receptor is not sized from geometry: it is made by lookup with a fixed
                    ' 4.0 cut length, quantity 1 and the color "Cloud".
                    sPartDescription = "Wood Cover Receptor"
                    sPartModelId = "MW021"
                    strDascription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, "", "", sSegBOrientation, False)
                    dInstCutLength = 4.0F
                    dInstQty = 1.0F
                    oFrameData.Add(New MultilevelBomInstruction("Color", "Cloud"))
                    oFrameData.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                    oFrameData.Add(New MultilevelBomInstruction("Cut Length", CStr(dInstCutLength)))
                    oFrameData.Add(New MultilevelBomInstruction("Orientation", sSegBOrienationHorVert))
                    oFrameData.Add(New MultilevelBomInstruction("Hinging", hinge2))

                    CreatePartByLookup(oClosestMull, "Vinyl Extrusion", sPartModelId, sPartModelId, strDascription, dInstQty, "Cloud", sPartDescription, sFramePocketHemStyle, oFrameData, Nothing)
                Else
                    sPartDescription = "Interior Stop"
                    sPartNamingPartLookup = "Vinyl Extrusion"
                    ' Vinyl stops use MW006 on every side. Head and sill lose 2.234375 per end
                    ' beside a narrow mull; otherwise Midnight or Bronze interiors lose 2.40625
                    ' and other colors 2.375, e.g. 4.8125 against 4.75 over both ends.
                    If sSegBOrientation = "Head" Or sSegBOrientation = "Sill" Then
                        sPartModelId = "MW006"
                        If bMullTypeNarrow = True Then
                            dInstGapDeductForward = -2.234375F
                            dInstGapBack = -2.234375F
                        Else
                            If sInteriorFinishInfo.Color.Contains("Midnight") Or sInteriorFinishInfo.Color.Contains("Bronze") Then
                                dInstGapDeductForward = -2.40625F
                                dInstGapBack = -2.40625F
                            Else
                                dInstGapDeductForward = -2.375F
                                dInstGapBack = -2.375F
                            End If
                        End If
                    ElseIf sSegBOrientation = "RightSide" Or sSegBOrientation = "LeftSide" Then
                        sPartModelId = "MW006"
                        ' Vertical stops lose 1.204 per end on Midnight or Bronze interiors and
                        ' 1.189 on others; the narrow-mull flag is not checked here.
                        If sInteriorFinishInfo.Color.Contains("Midnight") Or sInteriorFinishInfo.Color.Contains("Bronze") Then
                            dInstGapDeductBack = -1.204F
                            dInstGapFront = -1.204F
                        Else
                            dInstGapDeductBack = -1.189F
                            dInstGapFront = -1.189F
                        End If
                    End If

                    oFrameData.Add(New MultilevelBomInstruction("Color", sConfigProductName))

                    oFrameData.Add(New MultilevelBomInstruction("Orientation", sSegBOrienationHorVert))
                    oFrameData.Add(New MultilevelBomInstruction("Hinging", hinge2))

                    strDascription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, "", sConfigProductName, sSegBOrientation, False)
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.0F, 0.0F, 0.0F, 0.0F, dInstGapDeductBack, dInstGapDeductForward, dInstGapFront, dInstGapBack, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSettings)
                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(strDascription, sPartModelId, "Vinyl Extrusion", sPartDescription, 0.0F, oCompSettings, oWindow, oClosestMull, oSegs, oSegB, oFrameData)
                End If

                ' Clips are made only for stationary or picture units, with the cut length taken
                ' as segment length plus the negative end deductions.
                If sHiding = "S" OrElse bIsPicture = True Then
                    sPartDescription = "Clip"
                    sPartModelId = "MW029"
                    dInstCutLength = CSng(oSegB.CompLength)
                    ' Head and sill sum the forward and back deductions, e.g. a 30 head gives 30 -
                    ' 3.75 - 3.75 = 22.5, or 22.75 beside a narrow mull. Sides sum the back and
                    ' front deductions.
                    If sSegBOrientation = "Head" Or sSegBOrientation = "Sill" Then
                        If bMullTypeNarrow = True Then
                            dInstGapDeductForward = -3.625F
                            dInstGapBack = -3.625F
                        Else
                            dInstGapDeductForward = -3.75F
                            dInstGapBack = -3.75F
                        End If
                        dInstCutLength += dInstGapDeductForward + dInstGapBack
                    ElseIf sSegBOrientation = "LeftSide" Or sSegBOrientation = "RightSide" Then
                        dInstGapDeductBack = -3.75F
                        dInstGapFront = -3.75F
                        dInstCutLength += dInstGapDeductBack + dInstGapFront
                    End If

                    ' Only clips longer than 16 are emitted, e.g. a 20 side gives 20 - 7.5 = 12.5
                    ' and gets no clip.
                    If dInstCutLength > 16.0F Then
                        oFrameData.Add(New MultilevelBomInstruction("Color", ""))
                        oFrameData.Add(New MultilevelBomInstruction("Orientation", sSegBOrienationHorVert))

                        strDascription = CSSharedFunctions.BOM_CreatePartDescription(sPartDescription, "", "", sSegBOrientation, False)
                        oFrameData.Add(New MultilevelBomInstruction("Hinging", hinge2))
                        oFrameData.Add(New MultilevelBomInstruction("Cut Length", CStr(dInstCutLength)))
                        CreatePartByLookup(oClosestMull, "Vinyl Extrusion", sPartModelId, sPartModelId, strDascription, 1.0F, "", sPartDescription, sFramePocketHemStyle, oFrameData, Nothing)
                    End If
                End If
            Next
        End If

        ' Regrouping into sub-assemblies happens only for "Complete Unit" and "Frame Only" unit
        ' types.
        Dim sSashOperationType_Frame As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        ' One marker instruction instance is appended to each original part that gets copied into
        ' a sub-assembly below.
        Dim oKeepFramePartsTogether As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        If sSashOperationType_Frame = "Complete Unit" Or sSashOperationType_Frame = "Frame Only" Then
            Dim oSubFrameAssy As New MultiLevelBom(sFrameCutParts, 1.0F)
            Dim oClipFrameAssy As New MultiLevelBom(sClip, 1.0F)
            ' The "Is Subunit Included" value is passed down to the new sub-assembly when the
            ' parent has it.
            If oAssembly.Instructions("Is Subunit Included") IsNot Nothing Then AddNewAssembyInstruction(oSubFrameAssy, "Is Subunit Included", oAssembly.Instructions("Is Subunit Included").Value)
            For Each oPart As MultiLevelBomPart In oAssembly.Parts
                ' Parts whose description contains "Frame" stay where they are. Clip parts are
                ' copied into the clip assembly and flagged with BOM_AddAssemblyForPart; every
                ' other part is copied into "Frame Cut Parts".
                If oPart.Description.Contains("Frame") = False Then
                    Dim oNewPart As New MultiLevelBomPart
                    If oPart.Description.Contains("Clip") = False Then
                        oNewPart = CopyBOMParts(oNewPart, oPart)
                        oSubFrameAssy.Parts.Add(oNewPart)
                        oPart.Instructions.Add(oKeepFramePartsTogether)
                    Else
                        oNewPart = CopyBOMParts(oNewPart, oPart)
                        oClipFrameAssy.Parts.Add(oNewPart)
                        oPart.Instructions.Add(oKeepFramePartsTogether)
                        oNewPart.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                    End If
                End If
            Next

            Dim oSubInteriorStopAssy As New MultiLevelBom("Interior Stop", 1.0F)
            If oAssembly.Instructions("Is Subunit Included") IsNot Nothing Then AddNewAssembyInstruction(oSubInteriorStopAssy, "Is Subunit Included", oAssembly.Instructions("Is Subunit Included").Value)
            ' Stop parts already copied into "Frame Cut Parts" are copied again into a nested
            ' "Interior Stop" assembly; the marker goes on the copies in "Frame Cut Parts", not on
            ' the originals.
            For Each oFramePart As MultiLevelBomPart In oSubFrameAssy.Parts
                If oFramePart.Description.Contains("Stop") Then
                    Dim oNewPart As New MultiLevelBomPart
                    oNewPart = CopyBOMParts(oNewPart, oFramePart)
                    oSubInteriorStopAssy.Parts.Add(oNewPart)
                    oFramePart.Instructions.Add(oKeepFramePartsTogether)
                    oNewPart.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                End If
            Next
            ' Each sub-assembly is attached only when it received parts, so units with no stops or
            ' clips get no empty groups.
            If oSubInteriorStopAssy.Parts.Count > 0 Then oSubFrameAssy.Add(oSubInteriorStopAssy)
            If oSubFrameAssy.Parts.Count > 0 Then oAssembly.Add(oSubFrameAssy)
            If oClipFrameAssy.Parts.Count > 0 Then oAssembly.Add(oClipFrameAssy)
        End If
        ' The assembly's remaining parts are sorted once all parts and sub-assemblies are in
        ' place.
        oAssembly.Parts.Sort()
    End Sub
#End Region

End Class
