' Builds the frame bill of materials for a two-sash double-hung window. It reads finish colors and
' configuration answers from the window, rotates the frame segments into left side, head, right
' side, sill order, and adds to oAssembly the vinyl, wood and aluminum parts that each segment
' needs, depending on the model and the bStudio flag. For units where bStudio is False, it then
' adds keeper and lock sash stops whose cut lengths come from the sash split answer, the
' fixed-sash answer, the glass heights and the frame height. For complete and frame-only units, it
' finally copies the parts into grouped sub-assemblies and tags the originals. One instruction
' list and one CompSettings object are shared by every part it creates; the list only gains
' entries and is passed to every creation call.
Imports WeltaRia
Imports WeltaRia.VSAPKLibrary
Imports TormeVex.Enums
Imports WeltaRia.MullHelpers
Imports System.Math
Imports TormeVex


Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary


#Region "Parts in the frame for a Forgent Double Hung Window 2 Unit"


    ''' <summary>
    ''' Creates every frame part for oWindow under oAssembly. oSegs is passed ByVal, so the rotated
    ''' array assigned to it further down replaces only the local variable, not the caller's.
    ''' Geometry parts go through CreatePartGeoBOM_GetCompSettings followed by
    ''' CreatePartGeoBOM_CreatePart. The screen receiver and the sash stops go through
    ''' CreatePartByLookup. The grouping at the end runs over oAssembly.Parts as it stands after all
    ''' of these calls.
    ''' </summary>
    Private Sub CreateBOMParts_Forgent_DoubleHungWindow2_Frame(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oSegs() As CompSegment)
        'Handles the creation of all Frame parts for DoubleHungWindow Unit.

        Dim oCommon As VSACommon = oWindow.ParentCommon
        ' Declared here but created only once, further down. Every GetCompSettings call refills
        ' this same object before the matching CreatePart call reads it, so each settings call
        ' must come right before its create call.
        Dim oCompSetting As CompSettings
        Dim oUnitBom As CommonLibrary.MultilevelBom = oWindow.MultiLevelBOM("Unit")
        Dim oSubMullGroup As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)

        Dim sAssembly As String = ""
        Dim sColor As String = ""

        'Getting the description of the Interior and Exterior color of the window.
        Dim kInteriorColor As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
        ' The full interior and exterior info records feed the three vinyl color lookups and the
        ' finishing strip color choice. The single-field strings below repeat the same lookup and
        ' keep only one field each.
        Dim kExteriorColor As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        'Getting the base color of the Exterior of the frame
        Dim sFrameExteriorBaseColor As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).BaseColor
        'Getting the finish of the unit
        Dim sFrameExteriorFinish As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Finish
        ' The full exterior color goes only to the screen receiver. The exterior base color goes
        ' to the wood-model sill riser and to every keeper stop.
        Dim sFrameExteriorColor As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Color
        'Getting the color and finish of the Interior of the frame
        Dim sFrameInteriorColor As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Color
        ' Interior color and interior finish are joined with a space into sWoodPartColor, which
        ' every wood part uses.
        Dim sFrameInteriorFinish As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Finish

        Dim sProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)

        ' Unit type gates two things: the screen receiver needs exactly "Complete Unit", and the
        ' final regrouping needs "Complete Unit" or "Frame Only". With the empty default, neither
        ' happens.
        Dim sUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        ' Model decides which sill riser, adaptor and insert parts are made, and whether any wood
        ' parts are made. A model string without the wood-model marker, including the empty
        ' default, takes the vinyl-only branches.
        Dim sModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        ' Only a value containing "Yes" matters. It makes the keeper lengths of even splits be
        ' recalculated from the sash weights after the normal length rules have run.
        Dim sWindowOpeningControl As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Opening Control Device", False, "")

        'See if this is a studio unit
        Dim sProductTreeName As String = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, oWindow)
        Dim bStudio As Boolean = False
        ' The test is a case-sensitive substring match on the product tree name. When bStudio is
        ' True, the slope sill, sill riser, head jamb insert, screen receiver and all sash stops
        ' are skipped, and four-sided finishing strips, adaptors, jamb inserts and wood stops are
        ' made instead.
        If sProductTreeName.Contains("Studio") Then
            bStudio = True
        End If

        Dim sPerformance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        Dim sOperationMode As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        Dim sGlassThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True, "")
        Dim sFractionalGlassThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Fractional Glass Thickness", True, "")
        Dim dGlassThickness As Single = CommonConstants.Frac2Num(sFractionalGlassThickness)
        Dim sJambDepth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
        ' The screen receiver is added only when this answer equals "Half Screen" exactly.
        Dim sScreenLevel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")

        'See if this window has radius heads
        Dim bUniqueHead As Boolean = CSSharedFunctions.CC_IsRadiusHead(oWindow)

        'Declare a new instruction list 
        Dim oInstructionList As New CommonLibrary.MultilevelBomInstructionList
        ' The sequence code is passed only to CreatePartByLookup, which means the screen receiver
        ' and the sash stops. The geometry-based parts never receive it.
        Dim sPartType As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

        'Determines Frame Dimensions needed for parts
        Dim dFrameHeight As Single = oWindow.Height
        ' Frame height later drives the even-split stop lengths through its height bands.
        Dim dFrameWidth As Single = oWindow.Width

        ' Both heights stay 0 when no matching glass sub unit exists. The cottage and reverse stop
        ' formulas then work from 0; for example, with no lower glass, a fixed-top cottage lock
        ' length is just 0 + 0.375.
        Dim dUpperGlassHeight As Single = 0, dLowerGlassHeight As Single = 0
        ' Only the first glass of each matching sub unit is read, because of Exit For. If two sub
        ' units share a name, the later one in the list overwrites the height.
        For Each oUnit As WeltaRia.Window In CommonConstants.FindSubUnits(oWindow, "Glass")
            ' Sub unit names must match "Upper Glass" and "Lower Glass" exactly; any other name is
            ' ignored.
            If oUnit.SubUnitName = "Upper Glass" Then
                For Each Glass As WeltaRia.Glass In oUnit.glass
                    dUpperGlassHeight = Glass.Height
                    Exit For
                Next
            ElseIf oUnit.SubUnitName = "Lower Glass" Then
                For Each Glass As WeltaRia.Glass In oUnit.glass
                    dLowerGlassHeight = Glass.Height
                    Exit For
                Next
            End If
        Next

        'Determine if Unit has a Horizontal/Vertical Mull
        Dim bSillSashCover As Boolean = False
        Dim bSlopeSill As Boolean = False

        ' Add all the mulls into a list
        Dim oMullList As New MullList
        ' Mulls from all four sides are gathered into one list, because the loop below only asks
        ' whether any mull of each type exists anywhere around the window.
        oMullList.AddRange(oWindow.TopMulls)
        oMullList.AddRange(oWindow.BottomMulls)
        oMullList.AddRange(oWindow.LeftMulls)
        oMullList.AddRange(oWindow.RightMulls)

        ' Find the stacking mull 
        For Each oMull As Mull In oMullList
            ' A single horizontal mull on any side sets bSlopeSill, and a single vertical one sets
            ' bSillSashCover. Neither flag is ever reset to False inside the loop.
            If oMull.MullType = MullTypes.Horizontal Then bSlopeSill = True
            If oMull.MullType = MullTypes.Vertical Then bSillSashCover = True
        Next

        'Rotate the order of the segments so they go LeftSide, Head, RightSide, Sill
        oSegs = CSSharedFunctions.RotateCompSegments(oSegs)

        Dim sPartName As String = ""    'Holds the part name (i.e. Frame Elevation)
        Dim sPartNo As String = ""      'Holds the part number
        Dim sSpcKey As String = ""      'Holds the speckey for cut lists
        Dim sPartDesc As String = ""    'Holds the Part description

        ' This single instance is refilled by each settings call and reused for every geometry
        ' part.
        oCompSetting = New CompSettings
        ' Inside the segment loop, only the screen receiver assigns this value, and that happens
        ' only when bStudio is False. For a bStudio unit, the "Cut Length" instructions on the
        ' finishing strip and jamb inserts therefore carry 0. The sash stop section reuses this
        ' variable for the even-split band length.
        Dim dCutLength As Single = 0    'Holds the desired cut length for the part
        ' Set per part. The sash stop section fixes it at 2, and that value is used for every
        ' keeper and lock.
        Dim dQty As Single = 0          'Holds the part quantity

        'Colors of the vinyl parts
        Dim sFrameColor As String = CreateBOMParts_ForgentColor_LookUp(kExteriorColor, kInteriorColor, "Film | Base Color | Film")
        Dim sSlopeSillColor As String = CreateBOMParts_ForgentColor_LookUp(kExteriorColor, kInteriorColor, "Film | Base Color | No Film")
        Dim sFinish As String = CreateBOMParts_ForgentColor_LookUp(kExteriorColor, kInteriorColor, "Base Color | Film")
        'Color of the wood parts
        Dim sWoodPartColor As String = sFrameInteriorColor & " " & sFrameInteriorFinish

        ' Holds either the interior base color or a fixed override, and is converted with CStr
        ' wherever it is used.
        Dim oFinishingStripColor As Object
        Dim oStudioStripColor As Object
        ' Head and sill codes are used only by the bStudio finishing strip, and they are reset to
        ' empty for each segment.
        Dim sHeadCode As String
        Dim sSillCode As String

        ' One pass per frame segment, in the rotated order. The parts added depend only on this
        ' segment's orientation, the model and bStudio.
        For iSeg As Integer = 0 To oSegs.Length - 1
            Dim oSeg As CompSegment = oSegs(iSeg)
            Dim sSegOrientation As String = oSeg.Orientation.ToString

            Dim iPrev As Integer = iSeg - 1
            ' The neighbor indexes wrap around the ends of the array. With four segments, segment
            ' 0's previous is 3, and segment 3's next is 0.
            If iPrev < 0 Then
                iPrev = oSegs.Length - 1
            End If
            Dim oPrevSeg As CompSegment = oSegs(iPrev)
            Dim sPrevOrientation As String = oPrevSeg.Orientation.ToString

            Dim iNext As Integer = iSeg + 1
            If iNext > oSegs.Length - 1 Then
                iNext = 0
            End If
            Dim oNextSeg As CompSegment = oSegs(iNext)
            Dim sNextOrientation As String = oNextSeg.Orientation.ToString

            ' These deductions and offsets are reset to 0 for each segment. Only the four start
            ' and end offsets are assigned, for the Frame part; the other parts pass literal
            ' offsets instead.
            Dim dHeadDeduct As Single = 0
            Dim dSillDeduct As Single = 0
            Dim dLeftDeduct As Single = 0
            Dim dRightDeduct As Single = 0
            Dim dHeadOffset As Single = 0
            Dim dStartOffset1 As Single = 0
            Dim dEndOffset1 As Single = 0
            Dim dStartOffset2 As Single = 0
            Dim dEndOffset2 As Single = 0
            Dim dSillOffset As Single = 0
            Dim dSideOffset As Single = 0
            ' A left-side segment gets this width of 5 in dLeftWidth, a right-side segment gets it
            ' in dRightWidth, and head and sill segments get 0 in both.
            Dim oSideWidth As Object = 5
            Dim dLeftWidth As Single = 0
            Dim dRightWidth As Single = 0

            If sSegOrientation = "LeftSide" Then
                dLeftWidth = CSng(oSideWidth)
                dRightWidth = 0
            ElseIf sSegOrientation = "RightSide" Then
                dLeftWidth = 0
                dRightWidth = CSng(oSideWidth)
            Else
                dLeftWidth = 0
                dRightWidth = 0
            End If

            Dim sOrientation As String = ""
            ' Head and sill map to "Horizontal", and the two sides map to "Vertical". Any other
            ' orientation leaves an empty string, which then goes into every "Orientation"
            ' instruction for that segment.
            Select Case sSegOrientation
                Case "Head", "Sill"
                    sOrientation = "Horizontal"
                Case "LeftSide", "RightSide"
                    sOrientation = "Vertical"
            End Select

            'Frame
            sPartName = "Frame"
            ' A Frame part is added for every segment, whatever the model or bStudio. With the
            ' usual four segments, that gives four Frame parts, each with 0.125 start and end
            ' offsets.
            sPartNo = "MW061"
            sPartDesc = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", sFrameColor, sSegOrientation, False)
            dStartOffset1 = 0.125
            dEndOffset1 = 0.125
            dStartOffset2 = 0.125
            dEndOffset2 = 0.125
            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameColor))
            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
            ' Arguments are positional. The first four numbers are per-part sizes, followed by the
            ' two start/end offset pairs. Among the string arguments, the fourth takes the head
            ' code ("HD" or "SD") and the eleventh takes the sill code ("SL" or "SD"). The Frame
            ' leaves all of them empty.
            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1.295, 1.295, 1.295, 1.295, dStartOffset1, dEndOffset1, dStartOffset2, dEndOffset2, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSetting)
            ' Geometry is resolved against the first window of oCommon, together with the full
            ' segment list and the current segment, so the helper can see the whole outline.
            CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDesc, sPartNo, "Vinyl Extrusion", sPartName, 0, oCompSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructionList)

            'Slope Sill
            If Not bStudio AndAlso sSegOrientation = "Sill" Then
                sPartName = "Slope Sill"
                sPartNo = "MW015"
                sPartDesc = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", sSlopeSillColor, sSegOrientation, False)
                oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sSlopeSillColor))
                oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1.108, 1.108, 1.108, 1.108, 0, -1.343625, 0, -1.343625, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDesc, sPartNo, "Vinyl Extrusion", sPartName, 0, oCompSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructionList)
            End If

            'Finishing Strip
            If Not bStudio Then
                sPartName = "Finishing Strip"
                sPartNo = "MW022"
                oFinishingStripColor = kInteriorColor.BaseColor
                ' Midnight is tested before Bronze, so a color containing both gives Black. Either
                ' override switches the part number from MW022 to MW114. The tests are
                ' case-sensitive substring matches.
                If kInteriorColor.Color.Contains("Midnight") Then
                    oFinishingStripColor = "Black"
                    sPartNo = "MW114"
                ElseIf kInteriorColor.Color.Contains("Bronze") Then
                    oFinishingStripColor = "Bronze"
                    sPartNo = "MW114"
                End If

                ' When bStudio is False, the head gets one strip, offset -1.172 at its end, and no
                ' Quantity instruction. Each side gets a Quantity of 2 and the same offset at its
                ' start. The sill segment gets no finishing strip.
                If sSegOrientation = "Head" Then
                    dQty = 1
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", CStr(oFinishingStripColor)))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                    sPartDesc = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", CStr(oFinishingStripColor), sSegOrientation, False)
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.193, 0.193, 0.193, 0.193, 0, -1.172, 0, -1.172, "", "", "", "HD", "", "", "", "", "", "", "", "", "", "", oCompSetting)
                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDesc, sPartNo, "Vinyl Extrusion", sPartName, 0, oCompSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructionList)
                ElseIf sSegOrientation = "LeftSide" Or sSegOrientation = "RightSide" Then
                    dQty = 2
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", CStr(oFinishingStripColor)))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", dQty))
                    sPartDesc = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", CStr(oFinishingStripColor), sSegOrientation, False)
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.193, 0.193, 0.193, 0.193, -1.172, 0, -1.172, 0, "", "", "", "SD", "", "", "", "", "", "", "", "", "", "", oCompSetting)
                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDesc, sPartNo, "Vinyl Extrusion", sPartName, 0, oCompSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructionList)
                End If
            ElseIf bStudio Then
                sPartName = "Finishing Strip"
                sPartNo = "MW022"
                oStudioStripColor = kInteriorColor.BaseColor
                If kInteriorColor.Color.Contains("Midnight") Then
                    oStudioStripColor = "Black"
                    sPartNo = "MW114"
                ElseIf kInteriorColor.Color.Contains("Bronze") Then
                    oStudioStripColor = "Bronze"
                    sPartNo = "MW114"
                End If

                sHeadCode = ""
                sSillCode = ""
                ' For a bStudio unit, all four segments get one strip each, with -1.172 at both
                ' ends. Head passes "HD", sill passes "SL", and sides pass "SD" in both code
                ' slots.
                If sSegOrientation = "Head" Then
                    dQty = 1
                    sHeadCode = "HD"
                ElseIf sSegOrientation = "Sill" Then
                    dQty = 1
                    sSillCode = "SL"
                ElseIf sSegOrientation = "LeftSide" Or sSegOrientation = "RightSide" Then
                    dQty = 1
                    sHeadCode = "SD"
                    sSillCode = "SD"
                End If

                oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", CStr(oStudioStripColor)))
                oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                ' dCutLength is still 0 at this point for a bStudio unit, so this instruction
                ' records a zero cut length.
                oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dCutLength))
                oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", dQty))
                sPartDesc = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", CStr(oStudioStripColor), sSegOrientation, False)
                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.193, 0.193, 0.193, 0.193, -1.172, -1.172, -1.172, -1.172, "", "", "", sHeadCode, "", "", "", "", "", "", sSillCode, "", "", "", oCompSetting)
                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDesc, sPartNo, "Vinyl Extrusion", sPartName, 0, oCompSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructionList)
            End If

            'Sill Riser, Adaptor and Jamb Inserts
            If sModel.Contains("Glastra/Wood") Then
                If Not bStudio Then
                    ' When bStudio is False, a sill riser goes on the sill in the exterior base
                    ' color and an adaptor goes on the head. The side segments get neither.
                    If sSegOrientation = "Sill" Then
                        sPartName = "Sill Riser"
                        sPartNo = "MW010"
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorBaseColor))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", sFrameExteriorBaseColor, sSegOrientation, False)
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.952, 0.952, 0.952, 0.952, 0, -1.326125, 0, -1.326125, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDesc, sPartNo, "Vinyl Extrusion", sPartName, 0, oCompSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructionList)
                    ElseIf sSegOrientation = "Head" Then
                        sPartName = "Adaptor"
                        sPartNo = "MW013"
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "Cloud", sSegOrientation, False)
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Cloud"))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.087, 0.087, 0.087, 0.087, 0, -1.4375, 0, -1.4375, "", "", "", "HD", "", "", "", "", "", "", "", "", "", "", oCompSetting)
                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDesc, sPartNo, "Vinyl Extrusion", sPartName, 0, oCompSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructionList)
                    End If
                ElseIf bStudio Then
                    ' Any of the four orientations passes this test, so a bStudio wood-model unit
                    ' gets an adaptor on every segment. The start offset is -1.8505, the end
                    ' offset is -1.4375, and both the "HD" and "SL" codes are set.
                    If sSegOrientation = "Head" Or sSegOrientation = "Sill" Or sSegOrientation = "LeftSide" Or sSegOrientation = "RightSide" Then
                        sPartName = "Adaptor"
                        sPartNo = "MW013"
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", "Cloud", sSegOrientation, False)
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", "Cloud"))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.087, 0.087, 0.087, 0.087, -1.8505, -1.4375, -1.8505, -1.4375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDesc, sPartNo, "Vinyl Extrusion", sPartName, 0, oCompSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructionList)
                    End If
                End If
            Else
                If Not bStudio AndAlso sSegOrientation = "Sill" Then
                    sPartName = "Sill Riser"
                    sPartNo = "MW011"
                    sPartDesc = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", sFinish, sSegOrientation, False)
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFinish))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                    ' The sill riser's end offset depends on whether the interior finish contains
                    ' "Film". Film uses -1.328125 and anything else uses -1.28125, so the filmed
                    ' riser is offset 0.046875 more at its end.
                    If kInteriorColor.Finish.Contains("Film") Then
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1.102, 1.102, 1.102, 1.102, 0, -1.328125, 0, -1.328125, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDesc, sPartNo, "Vinyl Extrusion", sPartName, 0, oCompSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructionList)
                    Else
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1.102, 1.102, 1.102, 1.102, 0, -1.28125, 0, -1.28125, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDesc, sPartNo, "Vinyl Extrusion", sPartName, 0, oCompSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructionList)
                    End If
                End If

                If Not bStudio Then
                    ' When bStudio is False, only the head gets a jamb insert. The sides and the
                    ' sill get none from this block.
                    If sSegOrientation = "Head" Then
                        sPartName = "Head Jamb Insert"
                        sPartNo = "MW123"
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", sFinish, sSegOrientation, False)
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFinish))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.571, 0.571, 0.571, 0.571, 0, -1.3125, 0, -1.3125, "", "", "", "HD", "", "", "", "", "", "", "", "", "", "", oCompSetting)
                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDesc, sPartNo, "Vinyl Extrusion", sPartName, 0, oCompSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructionList)
                    End If
                ElseIf sSegOrientation = "Head" Or sSegOrientation = "Sill" Then
                    sPartName = "Jamb Insert"
                    sPartNo = "MW123"
                    sPartDesc = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", sFinish, sSegOrientation, False)
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFinish))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dCutLength))
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.571, 0.571, 0.571, 0.571, 0, -1.3125, 0, -1.3125, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDesc, sPartNo, "Vinyl Extrusion", sPartName, 0, oCompSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructionList)
                ElseIf sSegOrientation = "LeftSide" Or sSegOrientation = "RightSide" Then
                    sPartName = "Jamb Insert"
                    sPartNo = "MW123"
                    sPartDesc = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", sFinish, sSegOrientation, False)
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFinish))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dCutLength))
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.571, 0.571, 0.571, 0.571, -1.78125, 0, -1.78125, 0, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSetting)
                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDesc, sPartNo, "Vinyl Extrusion", sPartName, 0, oCompSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructionList)
                End If
            End If

            'Wood parts
            If sModel.Contains("Glastra/Wood") Then
                If Not bStudio Then
                    ' When bStudio is False, the sill gets a cover (4419) and the head gets a stop
                    ' (4418). The sides get no wood parts.
                    If sSegOrientation = "Sill" Then
                        sPartName = "Cover"
                        sPartNo = "4419"
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", sWoodPartColor, sSegOrientation, False)
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sWoodPartColor))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Species", "Pine"))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1.211, 1.211, 1.211, 1.211, 0, -1.295, 0, -1.295, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDesc, sPartNo, "Wood Part", sPartName, 0, oCompSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructionList)
                    ElseIf sSegOrientation = "Head" Then
                        sPartName = "Stop"
                        sPartNo = "4418"
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", sWoodPartColor, sSegOrientation, False)
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sWoodPartColor))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Species", "Pine"))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.496, 0.496, 0.496, 0.496, 0, -1.328125, 0, -1.328125, "", "", "", "HD", "", "", "", "", "", "", "", "", "", "", oCompSetting)
                        CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDesc, sPartNo, "Wood Part", sPartName, 0, oCompSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructionList)
                    End If
                ElseIf bStudio AndAlso (sSegOrientation = "Head" Or sSegOrientation = "Sill" Or sSegOrientation = "LeftSide" Or sSegOrientation = "RightSide") Then
                    sPartName = "Stop"
                    sPartNo = "4418"
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sWoodPartColor))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Species", "Pine"))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                    sPartDesc = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", sWoodPartColor, sSegOrientation, False)
                    CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.496, 0.496, 0.496, 0.496, -1.300875, -1.285, -1.300875, -1.285, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSetting)
                    CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDesc, sPartNo, "Wood Part", sPartName, 0, oCompSetting, oCommon.Windows(0), oAssembly, oSegs, oSeg, oInstructionList)
                End If
            End If

            'Screen Receiver
            If Not bStudio And sScreenLevel = "Half Screen" AndAlso sUnitType = "Complete Unit" AndAlso sSegOrientation = "Head" Then
                sPartName = "Screen Receiver"
                sPartNo = "MW116"
                ' The cut length comes from a shared helper, not from segment geometry. The part
                ' is then made by CreatePartByLookup as an aluminum extrusion, so no CompSettings
                ' are used for it.
                dCutLength = GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartNo, sSegOrientation, sPartName)
                dQty = 1
                oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorColor))
                oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dCutLength))
                oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", dQty))
                oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientation))
                sPartDesc = CSSharedFunctions.BOM_CreatePartDescription(sPartName, "", sFrameExteriorColor, sSegOrientation, False)
                CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPartNo, sPartNo, sPartDesc, dQty, "", sPartName, sPartType, oInstructionList, Nothing)
            End If
        Next

        'Sash Stops
        If Not bStudio Then
            sPartName = "Sash Stop"
            sPartNo = "MW045"
            ' Every keeper and lock created below uses this quantity of 2.
            dQty = 2

            'Check for Top or Bottom Sash On
            Dim sSashOn As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Fixed Sash", True, "")
            Dim bSashFixed As Boolean = False
            Dim bSashOn As Boolean = False
            Dim bTopOn As Boolean = False
            Dim bBottomOn As Boolean = False
            Dim bBothOn As Boolean = False

            ' "Top Only", "Bottom Only" and "Top and Bottom" are the only answers that count as a
            ' fixed sash. Any other answer leaves bSashOn False, and the non-fixed length rules
            ' apply.
            If sSashOn = "Top Only" Then
                bTopOn = True
            ElseIf sSashOn = "Bottom Only" Then
                bBottomOn = True
            ElseIf sSashOn = "Top and Bottom" Then
                bBothOn = True
            End If

            If bTopOn = True Or bBottomOn = True Or bBothOn = True Then bSashOn = True


            'Check for Sash Split (Keep or Reverse)
            Dim bKeep As Boolean = False
            Dim bCottage As Boolean = False
            Dim bReverse As Boolean = False
            Dim bCustom As Boolean = False
            Dim bEven As Boolean = False
            Dim bSashSplit As Boolean = False
            Dim sSashSplitType As String = ""
            Dim dSashKeeperLength As Single = 0
            Dim dSashCottageKeeperLength As Single = 0
            Dim dSashLockLength As Single = 0
            Dim dSashCottageLockLength As Single = 0
            Dim dSashStopLength As Single = 0

            ' If the Sash Split dimension or its answer is missing, every split flag stays False.
            ' In that case no length rule matches and no keeper or lock is created, though the
            ' three shared instructions are still added.
            If Not oWindow.Dimensions("Sash Split") Is Nothing Then
                If Not oWindow.Dimensions("Sash Split").CurrentAnswer Is Nothing Then
                    sSashSplitType = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString
                    ' The split type is chosen by prefix. A Custom split is classified by
                    ' comparing the first two sub unit heights, so it needs at least two sub
                    ' units. A taller first sub unit counts as Reverse, equal heights count as
                    ' Even, and anything else counts as Cottage.
                    If sSashSplitType.StartsWith("Cottage") Then
                        bCottage = True
                    ElseIf sSashSplitType.StartsWith("Reverse") Then
                        bReverse = True
                    ElseIf sSashSplitType.StartsWith("Custom") Then
                        bCustom = True
                        If oWindow.SubUnits(0).Height > oWindow.SubUnits(1).Height Then
                            bReverse = True
                        ElseIf oWindow.SubUnits(0).Height = oWindow.SubUnits(1).Height Then
                            bEven = True
                        Else
                            bCottage = True
                        End If

                    ElseIf sSashSplitType.StartsWith("Even") Then
                        bEven = True
                    End If

                    If bCottage Or bReverse Or bCustom Then bSashSplit = True
                End If
            End If

            If bSashOn = True Then
                ' For a fixed cottage split, Top Only gives a lock length of lower glass + 0.375
                ' (30 gives 30.375) and a cottage keeper of 3.5. Bottom Only gives a keeper of
                ' lower − upper + 2.125 (30 and 20 give 12.125) and a cottage lock of upper + 0.5
                ' (20.5).
                If bCottage = True Then
                    If bTopOn Then
                        dSashLockLength = dLowerGlassHeight + 0.375
                        dSashCottageKeeperLength = 3.5
                    ElseIf bBottomOn Then
                        dSashKeeperLength = dLowerGlassHeight - dUpperGlassHeight + 2.125
                        dSashCottageLockLength = dUpperGlassHeight + 0.5
                    ElseIf bBothOn Then
                        dSashLockLength = dLowerGlassHeight + 0.375
                        dSashCottageLockLength = dUpperGlassHeight + 0.5
                    End If
                ElseIf bReverse = True Then
                    If bTopOn Then
                        dSashLockLength = dLowerGlassHeight + 0.375
                        dSashCottageKeeperLength = dUpperGlassHeight - dLowerGlassHeight + 2.575
                    ElseIf bBottomOn Then
                        dSashKeeperLength = 3.5
                        dSashCottageLockLength = dUpperGlassHeight + 0.5
                    ElseIf bBothOn Then
                        dSashLockLength = dLowerGlassHeight + 0.375
                        dSashCottageLockLength = dUpperGlassHeight + 0.5
                    End If
                ElseIf bEven = True Then
                    ' For even splits the band length depends on frame height. Up to 67.5 it is
                    ' 1.5; above 71.5 it is height / 2 − 31.875 (80 gives 8.125); anything in
                    ' between gives 3.875. The last ElseIf is always True, since bEven is already
                    ' True here.
                    If dFrameHeight <= 67.5 Then
                        dCutLength = 1.5
                    ElseIf dFrameHeight > 71.5 Then
                        dCutLength = dFrameHeight / 2 - 31.875
                    ElseIf bEven = True Then
                        dCutLength = 3.875
                    End If
                    ' Fixed even locks are half the frame height less a constant. With a height of
                    ' 70, the top lock is 35 − 3.0625 = 31.9375 and the bottom cottage lock is 35
                    ' − 2.90625 = 32.09375. The other stop takes the band length.
                    If bTopOn Then
                        dSashLockLength = dFrameHeight / 2 - 3.0625
                        dSashCottageKeeperLength = dCutLength
                    ElseIf bBottomOn Then
                        dSashKeeperLength = dCutLength
                        dSashCottageLockLength = dFrameHeight / 2 - 2.90625
                    ElseIf bBothOn Then
                        dSashLockLength = dFrameHeight / 2 - 3.0625
                        dSashCottageLockLength = dFrameHeight / 2 - 2.90625
                    End If
                End If
            Else
                ' For a non-fixed even split, both keepers take the same height-band value
                ' described above; a height of 70 gives 3.875 for each.
                If bEven = True Then
                    If dFrameHeight <= 67.5 Then
                        dSashKeeperLength = 1.5
                        dSashCottageKeeperLength = 1.5
                    ElseIf dFrameHeight > 71.5 Then
                        dSashKeeperLength = dFrameHeight / 2 - 31.875
                        dSashCottageKeeperLength = dFrameHeight / 2 - 31.875
                    ElseIf bEven = True Then
                        dSashKeeperLength = 3.875
                        dSashCottageKeeperLength = 3.875
                    End If
                ElseIf bCottage = True Then
                    dSashKeeperLength = dLowerGlassHeight - dUpperGlassHeight + 1.413
                    dSashCottageKeeperLength = 3.875
                ElseIf bReverse = True Then
                    dSashKeeperLength = 3.875
                    dSashCottageKeeperLength = dUpperGlassHeight - dLowerGlassHeight + 4.282
                End If
            End If

            'Adjust the stop lengths by sash weight when the unit has an opening control device
            Dim dTopSashWgt As Single
            Dim dBottomSashWgt As Single

            ' With an opening control device, even splits get both keeper lengths overwritten. At
            ' a height of 67.5 or less, the value is 1.5 if either sash weighs 38 or less, and
            ' 3.875 otherwise. Taller windows use height / 2 − 29.875, so 80 gives 10.125. Cottage
            ' and reverse splits keep their earlier lengths.
            If sWindowOpeningControl.Contains("Yes") Then
                dTopSashWgt = CSSharedFunctions.CustomValue("CalculateTopSashWeight", Nothing, oWindow)
                dBottomSashWgt = CSSharedFunctions.CustomValue("CalculateBottomSashWeight", Nothing, oWindow)

                If bEven = True Then
                    If oWindow.Height <= 67.5 Then
                        If dTopSashWgt <= 38 Or dBottomSashWgt <= 38 Then
                            dSashKeeperLength = 1.5
                            dSashCottageKeeperLength = 1.5
                        Else
                            dSashKeeperLength = 3.875
                            dSashCottageKeeperLength = 3.875
                        End If
                    Else
                        dSashKeeperLength = oWindow.Height / 2 - 29.875
                        dSashCottageKeeperLength = oWindow.Height / 2 - 29.875
                    End If
                End If

            End If


            ' These three instructions are added once and shared by every keeper and lock that
            ' follows. Each stop then adds only its own Color and Cut Length, and for some,
            ' another Orientation entry.
            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", "Vertical"))
            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", dQty))

            ' Every fixed-sash case makes a keeper, in the exterior base color, and then a lock,
            ' in sFinish, both as part MW045. Top Only cuts the keeper to the lock length and the
            ' lock to the cottage keeper length. Bottom Only uses the keeper length and the
            ' cottage lock length. Top and Bottom uses the lock length and the cottage lock
            ' length.
            If bSashOn = True Then
                If bCottage = True Then
                    If bTopOn Then
                        'Keeper
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorBaseColor))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashLockLength))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Keeper " & sPartName, "", sFrameExteriorBaseColor, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFrameExteriorBaseColor, sPartName, sPartType, oInstructionList, Nothing)

                        'Lock
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFinish))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashCottageKeeperLength))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", "Vertical"))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Lock " & sPartName, "", sFinish, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFinish, sPartName, sPartType, oInstructionList, Nothing)

                    ElseIf bBottomOn Then
                        'Keeper
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorBaseColor))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashKeeperLength))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", "Vertical"))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Keeper " & sPartName, "", sFrameExteriorBaseColor, "", False)

                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFrameExteriorBaseColor, sPartName, sPartType, oInstructionList, Nothing)

                        'Lock
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFinish))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashCottageLockLength))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Lock " & sPartName, "", sFinish, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFinish, sPartName, sPartType, oInstructionList, Nothing)


                    ElseIf bBothOn Then
                        'Keeper
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorBaseColor))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashLockLength))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Keeper " & sPartName, "", sFrameExteriorBaseColor, "", False)

                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFrameExteriorBaseColor, sPartName, sPartType, oInstructionList, Nothing)

                        'Lock
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFinish))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashCottageLockLength))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", "Vertical"))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Lock " & sPartName, "", sFinish, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFinish, sPartName, sPartType, oInstructionList, Nothing)
                    End If

                ElseIf bReverse = True Then
                    If bTopOn Then
                        'Keeper
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorBaseColor))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashLockLength))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Keeper " & sPartName, "", sFrameExteriorBaseColor, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFrameExteriorBaseColor, sPartName, sPartType, oInstructionList, Nothing)

                        'Lock
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFinish))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashCottageKeeperLength))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", "Vertical"))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Lock " & sPartName, "", sFinish, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFinish, sPartName, sPartType, oInstructionList, Nothing)
                    ElseIf bBottomOn Then
                        'Keeper
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorBaseColor))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashKeeperLength))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Keeper " & sPartName, "", sFrameExteriorBaseColor, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFrameExteriorBaseColor, sPartName, sPartType, oInstructionList, Nothing)

                        'Lock
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFinish))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashCottageLockLength))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", "Vertical"))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Lock " & sPartName, "", sFinish, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFinish, sPartName, sPartType, oInstructionList, Nothing)


                    ElseIf bBothOn Then
                        'Keeper
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorBaseColor))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashLockLength))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Keeper " & sPartName, "", sFrameExteriorBaseColor, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFrameExteriorBaseColor, sPartName, sPartType, oInstructionList, Nothing)

                        'Lock
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFinish))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashCottageLockLength))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", "Vertical"))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Lock " & sPartName, "", sFinish, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFinish, sPartName, sPartType, oInstructionList, Nothing)

                    End If
                ElseIf bEven = True Then
                    If bTopOn Then
                        'Keeper
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorBaseColor))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashLockLength))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Keeper " & sPartName, "", sFrameExteriorBaseColor, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFrameExteriorBaseColor, sPartName, sPartType, oInstructionList, Nothing)

                        'Lock
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFinish))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashCottageKeeperLength))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", "Vertical"))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Lock " & sPartName, "", sFinish, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFinish, sPartName, sPartType, oInstructionList, Nothing)
                    ElseIf bBottomOn Then
                        'Keeper
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorBaseColor))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashKeeperLength))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Keeper " & sPartName, "", sFrameExteriorBaseColor, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFrameExteriorBaseColor, sPartName, sPartType, oInstructionList, Nothing)

                        'Lock
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashCottageLockLength))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", "Vertical"))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Lock " & sPartName, "", sFinish, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFinish, sPartName, sPartType, oInstructionList, Nothing)

                    ElseIf bBothOn Then
                        'Keeper
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorBaseColor))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashLockLength))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Keeper " & sPartName, "", sFrameExteriorBaseColor, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFrameExteriorBaseColor, sPartName, sPartType, oInstructionList, Nothing)

                        'Lock
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFinish))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashCottageLockLength))
                        oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", "Vertical"))
                        sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Lock " & sPartName, "", sFinish, "", False)
                        CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFinish, sPartName, sPartType, oInstructionList, Nothing)


                    End If

                End If
            Else
                ' Without a fixed sash, the keeper always takes dSashKeeperLength and the lock
                ' always takes dSashCottageKeeperLength. The split type only decides how those two
                ' values were computed above.
                If bCottage = True Then
                    'Keeper
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorBaseColor))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashKeeperLength))
                    sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Keeper " & sPartName, "", sFrameExteriorBaseColor, "", False)
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFrameExteriorBaseColor, sPartName, sPartType, oInstructionList, Nothing)

                    'Lock
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFinish))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashCottageKeeperLength))
                    sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Lock " & sPartName, "", sFinish, "", False)
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFinish, sPartName, sPartType, oInstructionList, Nothing)
                ElseIf bReverse = True Then
                    'Keeper
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorBaseColor))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashKeeperLength))
                    sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Keeper " & sPartName, "", sFrameExteriorBaseColor, "", False)
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFrameExteriorBaseColor, sPartName, sPartType, oInstructionList, Nothing)

                    'Lock
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFinish))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashCottageKeeperLength))
                    sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Lock " & sPartName, "", sFinish, "", False)
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFinish, sPartName, sPartType, oInstructionList, Nothing)
                ElseIf bEven = True Then
                    'Keeper
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExteriorBaseColor))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashKeeperLength))
                    sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Keeper " & sPartName, "", sFrameExteriorBaseColor, "", False)
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFrameExteriorBaseColor, sPartName, sPartType, oInstructionList, Nothing)

                    'Lock
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFinish))
                    oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dSashCottageKeeperLength))
                    sPartDesc = CSSharedFunctions.BOM_CreatePartDescription("Lock " & sPartName, "", sFinish, "", False)
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNo, sPartNo, sPartDesc, dQty, sFinish, sPartName, sPartType, oInstructionList, Nothing)
                End If
            End If
        End If

        '***************************************
        ' Remove the frame assembly for certain parts so no duplicate parts in the VinylJoin Listing
        '***************************************
        Dim oRemoveFrameAssembly As New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")

        ' Regrouping happens only for complete units and frame-only units. For other unit types,
        ' the parts stay flat in oAssembly.
        If sUnitType = "Complete Unit" Or sUnitType = "Frame Only" Then
            Dim oFrameAssembly As New MultilevelBom("Frame Cut Parts", 1)
            Dim oFinishingStripAssembly As New MultilevelBom("Finishing Strip", 1)
            Dim oScreenReceiver As New MultilevelBom("Screen Receiver", 1)

            ' Only the frame cut parts group gets the unit location ID instruction; the finishing
            ' strip and screen receiver groups do not.
            Call AddNewAssembyInstruction(oFrameAssembly, "Unit Location ID", oWindow.VisualIndicator)
            ' The loop covers every part already in oAssembly.Parts, not just those added by this
            ' method. A part whose description contains "Frame" (case-sensitive) is skipped and
            ' left as it is.
            For Each oPart As MultilevelBomPart In oAssembly.Parts

                If Not oPart.Description.Contains("Frame") Then
                    Dim oNewPart As New MultilevelBomPart

                    ' Parts fall into three buckets. Parts matching neither name go to the frame
                    ' cut parts group, finishing strips go to their own group, and the rest,
                    ' meaning screen receivers, go to the receiver group. A description containing
                    ' both names reaches the Else branch and ends up with the receivers.
                    If Not oPart.Description.Contains("Finishing Strip") And (Not oPart.Description.Contains("Screen Receiver")) Then
                        ' The copy goes into the group and is marked to be put back as a part
                        ' reference. The original stays in oAssembly.Parts and is tagged with the
                        ' remove instruction, which keeps it from being listed twice.
                        oNewPart = CopyBOMParts(oNewPart, oPart)
                        oFrameAssembly.Parts.Add(oNewPart)
                        oPart.Instructions.Add(oRemoveFrameAssembly)

                        ' Add the assembly instruction to put the part back in the assembly as a part reference
                        oNewPart.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))

                    ElseIf oPart.Description.Contains("Finishing Strip") And Not (oPart.Description.Contains("Screen Receiver")) Then
                        oNewPart = CopyBOMParts(oNewPart, oPart)
                        oFinishingStripAssembly.Parts.Add(oNewPart)
                        oPart.Instructions.Add(oRemoveFrameAssembly)

                        ' Add the assembly instruction to put the part back in the assembly as a part reference
                        oNewPart.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))

                    Else
                        oNewPart = CopyBOMParts(oNewPart, oPart)
                        oScreenReceiver.Parts.Add(oNewPart)

                        oPart.Instructions.Add(oRemoveFrameAssembly)

                        oNewPart.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                    End If


                End If
            Next

            ' Groups are attached only after the loop has finished and only when they hold parts,
            ' so an empty group is never added to oAssembly.
            If oFrameAssembly.Parts.Count > 0 Then oAssembly.Add(oFrameAssembly)
            If oFinishingStripAssembly.Parts.Count > 0 Then oAssembly.Add(oFinishingStripAssembly)
            If oScreenReceiver.Parts.Count > 0 Then oAssembly.Add(oScreenReceiver)
        End If
    End Sub

#End Region


End Class
