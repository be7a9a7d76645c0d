' Builds the frame bill of materials for a sliding or triple sliding window. It reads the window's
' interior and exterior finish info and its configuration answers, then walks each frame segment
' and adds frame extrusion, slope sill, finishing strip, sill riser, sash support, sash stop,
' cover, locator jig and screen receiver parts to the assembly it is given. Each part is added in
' one of two ways: a geometry-based call that uses the segment and its offsets, or a lookup call
' that gets a cut length and quantity computed beforehand. All parts share one instruction list
' and one set of working variables, which are overwritten part by part. After the segment loop,
' for complete units and frame-only units, every part whose description lacks "Frame" is copied
' into one of three subassemblies, and the original part is tagged for removal.
Imports System.Math
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.PKLibrary.PricingHelpers
Imports WeltaRia.PKLibrary.MilenixPrice
Imports WeltaRia.PKLibrary.MullHelpers
Imports WeltaRia.PKLibrary.TransomHelpers
Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "Forgent Part Method"
    ''' <summary>
    ''' The oSegs parameter is reassigned locally after rotation. Parts are added to oAssembly, not
    ''' to the unit BOM read into oBOM.
    ''' </summary>
    Private Sub CreateBOMParts_Forgent_SlidingWindow_Frame(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oSegs() As CompSegment)
        Dim bhasVerticalMull, bHasHorizonalMull, bIsRadiusHead As Boolean
        Dim oParentCommon As VSACommon = CType(oWindow.ParentCommon, VSACommon)
        Dim oCSettings As CompSettings
        Dim oIList As CommonLibrary.MultilevelBomInstructionList
        Dim oXInst As CommonLibrary.MultilevelBomInstruction
        Dim oMullList As MullList
        Dim oWinfo, oWinfoInt As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim oBOM As CommonLibrary.MultilevelBom = oWindow.MultiLevelBOM.Item("Unit")
        Dim oSMG As SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
        Dim dCutLength, dGlassThickness, dWinHeight, dWinWidth, dCPartQty As Single
        Dim sFrameExtBaseColor, sFrameIntColor, sFrameExtColor, sGlassThicknessFraction, sColor1, sGlassThickness, sHinging, sColor, sFrameExtColor1, sFrameIntColor1, sIntColorFinish, sJambDepth As String
        Dim sSashSupportColor As String = ""

        ' Interior and exterior frame finish info are fetched once into structures that the color
        ' lookups and the finishing strip choice use later. The single string fields below are
        ' fetched by separate calls with the same arguments.
        oWinfoInt = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
        oWinfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        ' sFrameIntColor is read from the exterior side's Color, and sFrameExtColor1 and
        ' sFrameIntColor1 come from the interior side's Color and Finish. Later, sFrameIntColor
        ' colors the screen receiver instruction and sFrameExtBaseColor colors the wood-model sill
        ' riser.
        sFrameExtBaseColor = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).BaseColor
        sFrameExtColor = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Finish
        sFrameIntColor = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Color
        sFrameExtColor1 = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Color
        sFrameIntColor1 = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Finish

        Dim sInfo, sPartNumber, sPartDescription, sGroup, sPerformance, sPartName As String
        Dim sProductName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim sScreen, sColor2, sUnitType As String
        Dim oMull As Mull
        Dim iSeg As Integer
        Dim oCSeg As CompSegment
        Dim dTopOffsetBC, dBottomOffsetBC, dLeftOffsetBC, dRightOffsetBC As Single
        Dim oStripColor As Object
        Dim sOrientationType, sOrientation As String
        Dim oAssemblyFinishing, oAssemblyFrameCut, oAssemblyScreen As CommonLibrary.MultilevelBom
        Dim oCPart, oNewPart As CommonLibrary.MultilevelBomPart

        ' Configuration answers are read as back-end values with an empty default. sInfo (the
        ' Model) selects the Glastra/Wood parts, sHinging selects the side finishing strips,
        ' sUnitType gates the screen receiver and the final regrouping, and sScreen decides
        ' whether a plain sliding window enters the screen section.
        sInfo = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        sPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        sHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        sGlassThickness = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True, "")
        sGlassThicknessFraction = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Fractional Glass Thickness", True, "")
        ' The fractional thickness text is converted by Frac2Num and narrowed to Single.
        dGlassThickness = CSng(CommonConstants.Frac2Num(sGlassThicknessFraction))
        ' Jamb depth is read from the window's wrapping rather than from the window itself. A
        ' non-null ParentWrapping of any type other than VSAWrapping makes this CType throw.
        sJambDepth = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True, "")
        sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        sScreen = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")
        bIsRadiusHead = CC_IsRadiusHead(oWindow)

        ' One instruction list is created for the whole method and handed to every part call.
        ' Nothing in this method clears it, so each call receives every instruction added so far,
        ' in order of addition.
        oIList = New CommonLibrary.MultilevelBomInstructionList

        ' sGroup, the product sequence code for the frame, is passed to every lookup-built part.
        sGroup = CustomString("ReturnProductSequenceCodeFrame", CType(oWindow.ParentCommon, VSACommon), oWindow)
        dWinHeight = oWindow.Height
        dWinWidth = oWindow.Width

        ' The mull flags start False and turn True if any mull on the four sides is a transom
        ' mullion or a vertical mull. A mull appearing in more than one side list only repeats the
        ' same check.
        bHasHorizonalMull = False
        bhasVerticalMull = False
        oMullList = New MullList
        oMullList.AddRange(oWindow.TopMulls)
        oMullList.AddRange(oWindow.BottomMulls)
        oMullList.AddRange(oWindow.LeftMulls)
        oMullList.AddRange(oWindow.RightMulls)
        For Each oMull In oMullList
            If oMull.MullType = MullTypes.TransomMullion Then bHasHorizonalMull = True
            If oMull.MullType = MullTypes.MullVertical Then bhasVerticalMull = True
        Next

        ' The segments are replaced by the result of RotateCompSegments before the loop. That same
        ' rotated array is also what each geometry-based part call receives.
        oSegs = RotateCompSegments(oSegs)
        sPartName = ""
        sPartNumber = ""
        sPartDescription = ""
        oCSettings = Nothing
        dCutLength = 0
        dCPartQty = 0

        ' Three colors are derived from the exterior and interior info by lookup key: sColor1 for
        ' the frame extrusion, sColor2 for the slope sill, and sColor for the non-wood sill riser
        ' and the sash stop. sIntColorFinish joins interior Color and Finish with a space, so Gray
        ' and Matte give "Gray Matte".
        sColor1 = CStr(CreateBOMParts_ForgentColor_LookUp(oWinfo, oWinfoInt, "Film | Base Color | Film"))
        sColor2 = CStr(CreateBOMParts_ForgentColor_LookUp(oWinfo, oWinfoInt, "Film | Base Color | No Film"))
        sColor = CStr(CreateBOMParts_ForgentColor_LookUp(oWinfo, oWinfoInt, "Base Color | Film"))
        sIntColorFinish = sFrameExtColor1 & " " & sFrameIntColor1

        ' Each segment is handled on its own, and a part is added only for the orientations its
        ' branch names. As a result, a plain sliding window's LeftSide gets fewer parts than a
        ' triple sliding window's LeftSide.
        For iSeg = 0 To oSegs.Length - 1
            oCSeg = oSegs(iSeg)
            sOrientation = oCSeg.Orientation.ToString()

            ' Head and Sill map to Horizontal and the two sides to Vertical. Any other orientation
            ' string leaves the Orientation instruction empty.
            sOrientationType = ""
            Select Case sOrientation
                Case "Head", "Sill"
                    sOrientationType = "Horizontal"
                Case "LeftSide", "RightSide"
                    sOrientationType = "Vertical"
            End Select

            '''''''''''''''''''FRAME PARTS''''''''''''''''''''''''''''''''''''
            sPartName = "Frame"
            ' The MW003 frame extrusion gets Parent Assembly, Color and Orientation instructions
            ' but no Cut Length instruction. The geometry call receives the segment instead.
            sPartNumber = "MW003"
            sPartDescription = BOM_CreatePartDescription(sPartName, "", sColor1, sOrientation, False)
            ' Offsets are reset to 0.125 at the start of every segment. The Cover branch below
            ' changes two of them, and without this reset those values would carry into the next
            ' segment's Frame part.
            dTopOffsetBC = 0.125F
            dBottomOffsetBC = 0.125F
            dLeftOffsetBC = 0.125F
            dRightOffsetBC = 0.125F
            oIList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
            oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sColor1))
            oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
            ' The frame extrusion uses 1.693 for all four side values plus the offsets above. The
            ' geometry call gets the parent's first window rather than oWindow, along with the
            ' rotated segments and the current segment.
            CreatePartGeoBOM_GetCompSettings(1.693F, 1.693F, 1.693F, 1.693F, dTopOffsetBC, dBottomOffsetBC, dLeftOffsetBC, dRightOffsetBC, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCSettings)
            CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Vinyl Extrusion", sPartName, 0, oCSettings, oParentCommon.Windows(0), oAssembly, oSegs, oCSeg, oIList)

            sPartName = "Slope Sill"
            sPartNumber = "MW015"
            sPartDescription = BOM_CreatePartDescription(sPartName, "", sColor2, sOrientation, False)
            ' The slope sill cut length comes from the shared cut-length helper, keyed by part
            ' number, orientation and name, with a quantity of one. Both branches add the same
            ' five instructions in the same order.
            If sOrientation = "Sill" Or sOrientation = "Head" Then
                dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartNumber, sOrientation, sPartName))
                dCPartQty = 1
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dCPartQty)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sColor2))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNumber, sPartNumber, sPartDescription, dCPartQty, sColor2, sPartName, sGroup, oIList, Nothing)
            ElseIf sOrientation = "RightSide" Or CC_IsForgentTripleSlidingWindow(oWindow) And sOrientation = "LeftSide" Then
                dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartNumber, sOrientation, sPartName))
                dCPartQty = 1
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dCPartQty)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sColor2))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNumber, sPartNumber, sPartDescription, dCPartQty, sColor2, sPartName, sGroup, oIList, Nothing)
            End If

            ' The strip defaults to MW022 in the interior base color. An interior Color containing
            ' Midnight switches it to MW114 in Black, and one containing Bronze switches it to
            ' MW114 in Bronze; Midnight is checked first.
            sPartNumber = "MW022"
            oStripColor = oWinfoInt.BaseColor
            If oWinfoInt.Color.Contains("Midnight") Then
                oStripColor = "Black"
                sPartNumber = "MW114"
            ElseIf oWinfoInt.Color.Contains("Bronze") Then
                oStripColor = "Bronze"
                sPartNumber = "MW114"
            End If
            ' The Parent Assembly instruction is added for every segment, even when none of the
            ' strip branches below matches.
            oIList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
            ' The head gets both a short and a long interior strip, while the sill gets only a
            ' short one. Each strip gets its own cut length from the helper, keyed by its part
            ' name.
            If sOrientation = "Head" Then
                sPartName = "Finishing Strip Short"
                dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartNumber, sOrientation, sPartName))
                dCPartQty = 1
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", CStr(oStripColor)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Part Location", "Interior"))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dCPartQty)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                sPartDescription = BOM_CreatePartDescription(sPartName, "", CStr(oStripColor), sOrientation, False)
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNumber, sPartNumber, sPartDescription, dCPartQty, CStr(oStripColor), sPartName, sGroup, oIList, Nothing)
                sPartName = "Finishing Strip Long"
                dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartNumber, sOrientation, sPartName))
                dCPartQty = 1
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", CStr(oStripColor)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Part Location", "Interior"))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dCPartQty)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                sPartDescription = BOM_CreatePartDescription(sPartName, "", CStr(oStripColor), sOrientation, False)
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNumber, sPartNumber, sPartDescription, dCPartQty, CStr(oStripColor), sPartName, sGroup, oIList, Nothing)
            ElseIf sOrientation = "Sill" Then
                sPartName = "Finishing Strip Short"
                dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartNumber, sOrientation, sPartName))
                dCPartQty = 1
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", CStr(oStripColor)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Part Location", "Interior"))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dCPartQty)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                sPartDescription = BOM_CreatePartDescription(sPartName, "", CStr(oStripColor), sOrientation, False)
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNumber, sPartNumber, sPartDescription, dCPartQty, CStr(oStripColor), sPartName, sGroup, oIList, Nothing)
            ElseIf sOrientation = "LeftSide" And sHinging = "AF" Then
                sPartName = "Finishing Strip Exterior"
                dCutLength = CSng(dWinHeight - 3.125)
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", CStr(oStripColor)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Part Location", "Exterior"))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                ' dCPartQty is not assigned in this branch, so the Quantity written is whatever
                ' value the last earlier part left in it.
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dCPartQty)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                sPartDescription = BOM_CreatePartDescription(sPartName, "", CStr(oStripColor), sOrientation, False)
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNumber, sPartNumber, sPartDescription, dCPartQty, CStr(oStripColor), sPartName, sGroup, oIList, Nothing)
                sPartName = "Finishing Strip Interior"
                dCutLength = CSng(dWinHeight - 3.125)
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", CStr(oStripColor)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Part Location", "Interior"))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dCPartQty)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                sPartDescription = BOM_CreatePartDescription(sPartName, "", CStr(oStripColor), sOrientation, False)
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNumber, sPartNumber, sPartDescription, dCPartQty, CStr(oStripColor), sPartName, sGroup, oIList, Nothing)
            ElseIf sOrientation = "RightSide" And sHinging = "FA" Then
                sPartName = "Finishing Strip Exterior"
                dCutLength = CSng(dWinHeight - 3.125)
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", CStr(oStripColor)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Part Location", "Exterior"))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dCPartQty)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                sPartDescription = BOM_CreatePartDescription(sPartName, "", CStr(oStripColor), sOrientation, False)
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNumber, sPartNumber, sPartDescription, dCPartQty, CStr(oStripColor), sPartName, sGroup, oIList, Nothing)
                sPartName = "Finishing Strip Interior"
                dCutLength = CSng(dWinHeight - 3.125)
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", CStr(oStripColor)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Part Location", "Interior"))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dCPartQty)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                sPartDescription = BOM_CreatePartDescription(sPartName, "", CStr(oStripColor), sOrientation, False)
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNumber, sPartNumber, sPartDescription, dCPartQty, CStr(oStripColor), sPartName, sGroup, oIList, Nothing)
            End If

            ' A model containing Glastra/Wood takes sill riser MW010 in the exterior base color;
            ' any other model takes MW011 in sColor. In both cases the sill gets one piece, and
            ' the sides follow the same RightSide-or-triple-LeftSide rule as the slope sill.
            If sInfo.Contains("Glastra/Wood") Then
                sPartName = "Sill Riser"
                sPartNumber = "MW010"
                sPartDescription = BOM_CreatePartDescription(sPartName, "", sFrameExtBaseColor, sOrientation, False)
                If sOrientation = "Sill" Then
                    dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartNumber, sOrientation, sPartName))
                    dCPartQty = 1
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dCPartQty)))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExtBaseColor))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNumber, sPartNumber, sPartDescription, dCPartQty, sFrameExtBaseColor, sPartName, sGroup, oIList, Nothing)
                ElseIf sOrientation = "RightSide" Or CC_IsForgentTripleSlidingWindow(oWindow) And sOrientation = "LeftSide" Then
                    dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartNumber, sOrientation, sPartName))
                    dCPartQty = 1
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dCPartQty)))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameExtBaseColor))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNumber, sPartNumber, sPartDescription, dCPartQty, sFrameExtBaseColor, sPartName, sGroup, oIList, Nothing)
                End If
            Else
                sPartNumber = "MW011"
                sPartName = "Sill Riser"
                sPartDescription = BOM_CreatePartDescription(sPartName, "", sColor, sOrientation, False)
                If sOrientation = "Sill" Then
                    If oWinfoInt.Color.Contains("Midnight") Or oWinfoInt.Color.Contains("Bronze") Then
                        dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartNumber, sOrientation, sPartName))
                    Else
                        dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartNumber, sOrientation, sPartName))
                    End If
                    dCPartQty = 1
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dCPartQty)))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sColor))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNumber, sPartNumber, sPartDescription, dCPartQty, sColor, sPartName, sGroup, oIList, Nothing)
                ElseIf sOrientation = "RightSide" Or CC_IsForgentTripleSlidingWindow(oWindow) And sOrientation = "LeftSide" Then
                    dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartNumber, sOrientation, sPartName))
                    dCPartQty = 1
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dCPartQty)))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sColor))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNumber, sPartNumber, sPartDescription, dCPartQty, sColor, sPartName, sGroup, oIList, Nothing)
                End If
            End If

            ' Only the RightSide carries the sash support: a 3-long aluminum piece with an empty
            ' color, six pieces on a triple sliding window and one otherwise.
            If sOrientation = "RightSide" Then
                sPartName = "Sash Support"
                sPartNumber = "MW031"
                ' The description uses sSashSupportColor, which stays empty throughout this
                ' method.
                sPartDescription = BOM_CreatePartDescription(sPartName, "", sSashSupportColor, sOrientation, False)
                dCutLength = CSng("3")
                If CC_IsForgentTripleSlidingWindow(oWindow) Then
                    dCPartQty = 6
                Else
                    dCPartQty = 1
                End If
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", ""))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dCPartQty)))
                oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, sPartDescription, dCPartQty, "", sPartName, sGroup, oIList, Nothing)
                ' Non-triple windows also get a sash stop cut to height minus 3.5625, so a height
                ' of 48 gives 44.4375. Its quantity reuses the sash support quantity, which is 1
                ' on this path.
                If Not CC_IsForgentTripleSlidingWindow(oWindow) Then
                    sPartName = "Sash Stop"
                    sPartNumber = "MW045"
                    dCutLength = CSng(dWinHeight - 3.5625)
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sColor))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dCPartQty)))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                    sPartDescription = BOM_CreatePartDescription(sPartName, "", sColor, sOrientation, False)
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNumber, sPartNumber, sPartDescription, dCPartQty, sColor, sPartName, sGroup, oIList, Nothing)
                End If
            End If

            ' Glastra/Wood models also get a pine wood cover, built from geometry with zero side
            ' values and SD in two of the settings slots.
            If sInfo.Contains("Glastra/Wood") Then
                sPartName = "Cover"
                sPartNumber = "4419"
                If sOrientation = "Sill" Then
                    ' On the sill, the bottom and right offsets become -1.6875 while top and left
                    ' keep 0.125. The Cut Length written is the value last set in this segment; on
                    ' a Glastra/Wood sill, that is the MW010 sill riser length.
                    dBottomOffsetBC = -1.6875F
                    dRightOffsetBC = -1.6875F
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, dTopOffsetBC, dBottomOffsetBC, dLeftOffsetBC, dRightOffsetBC, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCSettings)
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sIntColorFinish))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Species", "Pine"))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                    sPartDescription = BOM_CreatePartDescription(sPartName, "", sIntColorFinish, sOrientation, False)
                    CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sPartName, 0, oCSettings, oParentCommon.Windows(0), oAssembly, oSegs, oCSeg, oIList)
                ElseIf sOrientation = "RightSide" Or sOrientation = "LeftSide" And CC_IsForgentTripleSlidingWindow(oWindow) Then
                    dTopOffsetBC = -2.15625F
                    dLeftOffsetBC = -2.15625F
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sIntColorFinish))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Species", "Pine"))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, dTopOffsetBC, dBottomOffsetBC, dLeftOffsetBC, dRightOffsetBC, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCSettings)
                    sPartDescription = BOM_CreatePartDescription(sPartName, "", sIntColorFinish, sOrientation, False)
                    CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sPartName, 0, oCSettings, oParentCommon.Windows(0), oAssembly, oSegs, oCSeg, oIList)
                End If
            End If

            ' The grouping is triple sliding Or (plain sliding And Half Screen). Every triple
            ' sliding window enters this block, but a plain sliding window enters only with a half
            ' screen.
            If CC_IsForgentTripleSlidingWindow(oWindow) Or CC_IsForgentSlidingWindow(oWindow) And sScreen = "Half Screen" Then
                ' The triple sliding LeftSide adds two pine locator jigs. The helper computes
                ' their cut length with an empty orientation, and their description carries no
                ' color or orientation.
                If CC_IsForgentTripleSlidingWindow(oWindow) AndAlso sOrientation = "LeftSide" Then
                    sPartName = "Locator Jig"
                    sPartNumber = "4419"
                    dCPartQty = 2
                    dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartNumber, "", sPartName))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Species", "Pine"))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dCPartQty)))
                    sPartDescription = BOM_CreatePartDescription(sPartName, "", "", "", False)
                    CreatePartByLookup(oAssembly, "Wood Part", sPartNumber, sPartNumber, sPartDescription, dCPartQty, "", sPartName, sGroup, oIList, Nothing)
                End If
                ' Only a Complete Unit qualifies. Within it, both sides of a triple sliding
                ' window, or only the LeftSide of a plain sliding window, get one MW116 screen
                ' receiver each, so a triple sliding complete unit gets one per side.
                If sUnitType = "Complete Unit" AndAlso (CC_IsForgentTripleSlidingWindow(oWindow) And (sOrientation = "LeftSide" Or sOrientation = "RightSide") Or CC_IsForgentSlidingWindow(oWindow) And sOrientation = "LeftSide") Then
                    sPartName = "Screen Receiver"
                    sPartNumber = "MW116"
                    dCutLength = CSng(GetCutLengthForgentTripleSlidingAndSlidingWindow(oWindow, oAssembly, sPartNumber, "", sPartName))
                    dCPartQty = 1
                    ' The Color instruction carries sFrameIntColor, while the lookup call itself
                    ' gets an empty color argument.
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Color", sFrameIntColor))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(dCPartQty)))
                    oIList.Add(New CommonLibrary.MultilevelBomInstruction("Orientation", sOrientationType))
                    sPartDescription = BOM_CreatePartDescription(sPartName, "", sFrameIntColor, sOrientation, False)
                    CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, sPartDescription, dCPartQty, "", sPartName, sGroup, oIList, Nothing)
                End If
            End If
        Next

        ' One RemoveAssembly instruction object is shared by every original part moved below.
        oXInst = New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        ' Regrouping runs only for Complete Unit and Frame Only; for other unit types, every part
        ' stays directly in oAssembly as added.
        If sUnitType = "Complete Unit" Or sUnitType = "Frame Only" Then
            oAssemblyFrameCut = New CommonLibrary.MultilevelBom("Frame Cut Parts", 1)
            oAssemblyFinishing = New CommonLibrary.MultilevelBom("Finishing Strip", 1)
            oAssemblyScreen = New CommonLibrary.MultilevelBom("Screen Receiver", 1)
            ' Only the frame cut subassembly gets a Unit Location ID instruction, taken from the
            ' window's visual indicator.
            AddNewAssembyInstruction(oAssemblyFrameCut, "Unit Location ID", oWindow.VisualIndicator)
            ' Any part whose description contains Frame is left in place untouched. Every other
            ' part is copied into a new part; the copy is marked with BOM_AddAssemblyForPart and
            ' the original gets the shared RemoveAssembly instruction.
            For Each oCPart In oAssembly.Parts
                If Not oCPart.Description.Contains("Frame") Then
                    oNewPart = New CommonLibrary.MultilevelBomPart
                    ' Descriptions are routed by substring. A description containing neither
                    ' Finishing Strip nor Screen Receiver goes to frame cut parts, and one
                    ' containing Finishing Strip without Screen Receiver goes to the finishing
                    ' strip group. The remaining descriptions all contain Screen Receiver and go
                    ' to the screen group.
                    If Not oCPart.Description.Contains("Finishing Strip") And Not oCPart.Description.Contains("Screen Receiver") Then
                        oNewPart = CopyBOMParts(oNewPart, oCPart)
                        oAssemblyFrameCut.Parts.Add(oNewPart)
                        oCPart.Instructions.Add(oXInst)
                        oNewPart.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                    ElseIf oCPart.Description.Contains("Finishing Strip") And Not oCPart.Description.Contains("Screen Receiver") Then
                        oNewPart = CopyBOMParts(oNewPart, oCPart)
                        oAssemblyFinishing.Parts.Add(oNewPart)
                        oCPart.Instructions.Add(oXInst)
                        oNewPart.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                    Else
                        oNewPart = CopyBOMParts(oNewPart, oCPart)
                        oAssemblyScreen.Parts.Add(oNewPart)
                        oCPart.Instructions.Add(oXInst)
                        oNewPart.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                    End If
                End If
            Next
            ' A subassembly is attached to oAssembly only when it received at least one part, so
            ' an empty group is never added.
            If oAssemblyFrameCut.Parts.Count > 0 Then
                oAssembly.Add(oAssemblyFrameCut)
            End If
            If oAssemblyFinishing.Parts.Count > 0 Then
                oAssembly.Add(oAssemblyFinishing)
            End If
            If oAssemblyScreen.Parts.Count > 0 Then
                oAssembly.Add(oAssemblyScreen)
            End If
        End If
    End Sub
#End Region

End Class
