' Builds the jambliner bill-of-materials parts for a window whose Model answer is "Majesta", and
' maps a frame species to the species used for cover parts. The main routine first resolves
' colour, finish and species values and the sash split, then walks the rotated frame segments. For
' each LeftSide or RightSide segment it adds vinyl jambliners, a closure, aluminium flange covers,
' PVC flange inserts, foam, weatherstrip, a stop block and hardware. Each part's length comes from
' window height, width, glass heights and sub-unit heights, and the part is handed to
' CreatePartGeoBOM_CreatePart or CreatePartByLookup. Parts go to the unit's Accessory Pack
' assembly when one exists, otherwise to the passed assembly, which is sorted once all segments
' are done.
Imports System.Math
Imports TormeVex
Imports WeltaRia

Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Collapses species variants into one cover species: "Knotty Alder" and "Spanish Cedar" give
    ''' "Alder", "Sapele" gives "Mahogany", and "Vertical Grain Fir" gives "Fir". Any species not
    ''' listed, such as "Cherry", comes back unchanged because the result starts as the input.
    ''' </summary>
    Private Function CreateBOMParts_Hung_Jambliner_GetCoverSpeciesFromFrameSpecies(ByVal strSpecies) As String
        ' The result is seeded with the input so that a species matching no Case falls through
        ' unchanged.
        Dim strCoverSpecies As String = strSpecies
        Select Case strSpecies
            Case "Knotty Alder", "Spanish Cedar"
                strCoverSpecies = "Alder"
            Case "Knotty Pine"
                strCoverSpecies = "Pine"
            Case "Mahogany (African)", "Sapele", "Mahogany (African)"
                strCoverSpecies = "Mahogany"
            Case "Mixed Grain Fir", "Vertical Grain Fir"
                strCoverSpecies = "Fir"
        End Select
        Return strCoverSpecies
    End Function

    ' No instructions needs to be cleared as this method always starts with an empty assembly.
    Private Sub CreateBOMParts_MajestaDH_Jambliner(ByVal oWindow As AWindow,
                                                   ByVal oAssembly As TormeVex.MultilevelBom,
                                                   ByVal oSegs() As CompSegment)
        ' Resolves where accessory parts go: the "Accessory Pack" child of the window's "Unit"
        ' BOM. If the Unit BOM is missing, or has no such child, the passed assembly is used
        ' instead, so the target is never Nothing when later parts are added.
        Dim oCommon As VSACommon = DirectCast(oWindow.ParentCommon, VSACommon)
        Dim oFrameUnitAssembly As TormeVex.MultilevelBom = oWindow.MultiLevelBOM("Unit")
        Dim oAccessoryPackAssembly As TormeVex.MultilevelBom = Nothing
        If oFrameUnitAssembly IsNot Nothing Then
            oAccessoryPackAssembly = oFrameUnitAssembly("Accessory Pack")
        End If
        If oAccessoryPackAssembly Is Nothing Then
            oAccessoryPackAssembly = oAssembly
        End If

        ' The product name is compared later only against "Single Hung", which decides whether the
        ' filler part is added per side.
        Dim strMilenixWindowProductName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim strWindowStyle As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        ' When this returns True, the two vinyl jambliner lengths are driven by half the window
        ' width rather than by fixed offsets.
        Dim blnIsRadiusHead_CC As Boolean = CC_IsRadiusHead(oWindow)
        Dim strWindowStyle_CC As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        Dim strFrameOrJambliner As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessaries", "Jambliner", True, "")

        Dim blnCottage As Boolean = False
        Dim blnCustom As Boolean = False
        Dim blnReverse As Boolean = False
        Dim blnStandard As Boolean = False
        Dim blnCustomEqual As Boolean = False
        Dim strSashSplit As String = ""

        'Window parent level values
        Dim dWindowHeight As Single = oWindow.Height
        Dim dWindowWidth As Single = oWindow.Width
        ' The code needs at least two glass entries, reading index 0 as the top glass and index 1
        ' as the bottom glass. The top value can be overwritten later by the Cottage and Reverse
        ' branches.
        Dim dTopGlassHeight As Single = oWindow.glass(0).Height
        Dim dBottomGlassHeight As Single = oWindow.glass(1).Height
        ' One instruction list is built up and passed to every part call below. Whatever is added
        ' for one part is still in the list when the next part is created, unless the called
        ' helpers change it.
        Dim oInstructions As New TormeVex.MultilevelBomInstructionList
        Dim strProductFramePart As String = CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

        'Establish the Part Number
        AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)

        ' These four values are read back from oAssembly's instructions. The species and finish
        ' call just above runs first, so those reads see what it set on the assembly.
        Dim strExteriorFinishColor As String = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
        Dim strExteriorFinishType As String = GetInstructionValues(oAssembly.Instructions("Finish Type"))
        Dim strInteriorSpeciesDescription As String = GetInstructionValues(oAssembly.Instructions("Interior Species"))
        Dim strExteriorSpeciesDescription As String = GetInstructionValues(oAssembly.Instructions("Exterior Species"))
        ' The exterior info supplies the colour code, abbreviation and QA colour for the aluminium
        ' parts. The interior info supplies only the finish used on the closure and stop block.
        Dim oExteriorFinishSpecies As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        Dim oInteriorFinishSpecies As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
        Dim strColorCode As String = oExteriorFinishSpecies.ColorCode
        Dim strColorAbbreviation As String = oExteriorFinishSpecies.ColorAbbreviation
        Dim strColor_QA As String = oExteriorFinishSpecies.Color_QA
        Dim strFinish As String = oInteriorFinishSpecies.ColorFinish
        Dim strFinishExt As String = oExteriorFinishSpecies.ColorFinish
        ' Stripping the suffix leaves a plain colour name. For example, "Bronze K-Kron2" becomes
        ' "Bronze".
        Dim strColor As String = strExteriorFinishColor
        If strColor.Contains(" K-Kron2") Then
            'Remove the K-Kron2 suffix from the exterior
            strColor = strColor.Replace(" K-Kron2", "")
        End If
        Dim strFinishType As String = strExteriorFinishType

        ' Primed or unfinished exteriors force both colour and finish type to "Primed". Only when
        ' that test fails do a K-Kron2 colour, an empty finish type or an "Unfinished" finish type
        ' switch the finish type to "70% Fluoropolymer". "Bronze K-Kron2" therefore ends as colour
        ' "Bronze" with finish "70% Fluoropolymer".
        If strExteriorFinishColor.Contains("Primed") Or strExteriorFinishColor.Contains("Unfinished") Then
            strColor = "Primed"
            strFinishType = "Primed"
        ElseIf strExteriorFinishColor.Contains("K-Kron2") Or strExteriorFinishType = "" Or strExteriorFinishType = "Unfinished" Then
            strFinishType = "70% Fluoropolymer"
        End If

        ' The cover species is taken from the interior species and is sent only on the closure, as
        ' the Lookup_ItemMasters_Field2 instruction.
        Dim strCoverSpecies As String = CreateBOMParts_Hung_Jambliner_GetCoverSpeciesFromFrameSpecies(strInteriorSpeciesDescription)
        Dim strInteriorFinish As String = strFinish

        Dim dTopSectionHt As Single = 0
        Dim dBottomSectionHt As Single = 0

        ' Any other window style adds no parts here and only reaches the final sort.
        If strWindowStyle = "Majesta" Then
            'Rotate oSegs back to zero index reference system (CUT from 90' index)
            oSegs = RotateCompSegments(oSegs)

            Dim strProdCode As String = ""
            Dim strItemMasterPartNumber As String = ""
            Dim strTitle As String = ""
            Dim strComment As String = ""
            Dim oSettings As CompSettings
            Dim dSashStileLength As Single = 0
            Dim dAdd As Single = 0

            ' When the "Sash Split" dimension is absent, all split flags stay False and every
            ' length below takes its Else formula.
            If oWindow.Dimensions("Sash Split") IsNot Nothing Then
                strSashSplit = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString
                ' StartsWith means an answer such as "Cottage 40/60" still counts as Cottage. The
                ' checks run in order, so only the first matching prefix sets a flag.
                If strSashSplit.StartsWith("Cottage") Then
                    blnCottage = True
                ElseIf strSashSplit.StartsWith("Reverse") Then
                    blnReverse = True
                ElseIf strSashSplit.StartsWith("Custom") Then
                    blnCustom = True
                    'Added this for the Equal Custom Split
                    If DirectCast(oWindow.SubUnits, WindowList)(0).Height > DirectCast(oWindow.SubUnits, WindowList)(1).Height Then
                        blnCustomEqual = True
                    End If

                End If

                ' Only Cottage sets blnStandard, so in the If chains below Reverse takes its
                ' own branch, and the Else branch runs for Custom or when Sash Split is
                ' missing or starts with none of those words.
                If blnCottage Then
                    blnStandard = True
                End If

            End If

            ' Only LeftSide and RightSide segments produce parts. Segments with any other
            ' orientation pass through the loop with no effect.
            For i As Integer = 0 To oSegs.Length - 1
                Dim oSelectedSeg As CompSegment = oSegs(i)
                Dim strCurrentSegmentOrientation As String = oSelectedSeg.Orientation.ToString
                ' Neighbour indexes wrap around the array. For i = 0 the previous segment is the
                ' last one, and for the last segment the next one is index 0.
                Dim intPreviousSegment As Integer = i - 1
                If intPreviousSegment < 0 Then
                    intPreviousSegment = oSegs.Length - 1
                End If
                Dim oPreviousSeg As CompSegment = oSegs(intPreviousSegment)
                Dim strPreviousSegOrientation As String = oPreviousSeg.Orientation.ToString
                Dim intNextSegment As Integer = i + 1
                If intNextSegment > oSegs.Length - 1 Then
                    intNextSegment = 0
                End If
                Dim oNextSeg As CompSegment = oSegs(intNextSegment)
                Dim strNextSegOrientation As String = oNextSeg.Orientation.ToString
                Dim dLHBevelAngle As Single
                Dim dRHBevelAngle As Single
                ' A LeftSide segment gets a 14° bevel on its left end and 0 on its right end. A
                ' RightSide segment gets the mirror of that. These angles go into the bevel and
                ' edge instructions of the jambliners, filler and inserts.
                Dim dBevelAngleCheck = 14
                dLHBevelAngle = 0
                dRHBevelAngle = 0
                If strCurrentSegmentOrientation = "LeftSide" Then
                    dLHBevelAngle = dBevelAngleCheck
                    dRHBevelAngle = 0
                ElseIf strCurrentSegmentOrientation = "RightSide" Then
                    dLHBevelAngle = 0
                    dRHBevelAngle = dBevelAngleCheck
                Else
                    dLHBevelAngle = 0
                    dRHBevelAngle = 0
                End If

                Dim dX As Single = 0
                Dim dY As Single = 0
                Dim dSectionHt As Single = 0
                Dim dDepth As Single = 0
                Dim dLength As Single = 0

                ' Every part from here to the end of this block is added once per side segment, so
                ' a window with one left and one right segment gets two of each.
                If strCurrentSegmentOrientation = "LeftSide" Or strCurrentSegmentOrientation = "RightSide" Then
                    'Jambliner Inboard Standard - IN BRD PVC MJ
                    strItemMasterPartNumber = "B5813"
                    strProdCode = "JBLNR IN BRD PVC MJ"
                    strComment = BOM_CreatePartDescription(strProdCode, "", "", strCurrentSegmentOrientation, False)
                    oInstructions.AddRange(AddBevelAndEdgeAngleInstructions(dLHBevelAngle, dRHBevelAngle))

                    If blnIsRadiusHead_CC = True Then
                        ' Window height cancels out, so the value passed is minus half the width
                        ' minus 1.0625. For a 36 wide window that gives -18 - 1.0625 = -19.0625.
                        Dim dInboardLength As Single = dWindowHeight - dWindowWidth / 2 - 1.0625 - dWindowHeight
                        CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, "", "", "", "SD", "SD", "SD", "SD", "SD", "", "", "SD", "", "", "", oSettings)
                        CreatePartGeoBOM_CreatePart(strComment, strItemMasterPartNumber, "Vinyl Component", strProdCode, dInboardLength, oSettings, oWindow, oAssembly, oSegs, oSelectedSeg, oInstructions)

                    Else
                        ' Window height cancels out, so the value passed is -3.125 for every
                        ' window height.
                        Dim dInboardLength As Single = dWindowHeight - 3.125 - dWindowHeight
                        CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, "", "", "", "SD", "SD", "SD", "SD", "SD", "", "", "SD", "", "", "", oSettings)
                        CreatePartGeoBOM_CreatePart(strComment, strItemMasterPartNumber, "Vinyl Component", strProdCode, dInboardLength, oSettings, oWindow, oAssembly, oSegs, oSelectedSeg, oInstructions)
                    End If

                    'Jambliner Outboard Standard - OUT BRD PVC MJ
                    strItemMasterPartNumber = "B5813"
                    strProdCode = "JBLNR OUT BRD PVC MJ"
                    strComment = BOM_CreatePartDescription(strProdCode, "", "", strCurrentSegmentOrientation, False)

                    If blnIsRadiusHead_CC = True Then
                        ' Unlike the inboard piece, height is not subtracted back here. A 60 by 36
                        ' window gives 60 - 18 - 0.28125 = 41.71875.
                        Dim dOutboardLength As Single = dWindowHeight - dWindowWidth / 2 - 0.28125
                        CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, "", "", "", "SD", "SD", "SD", "SD", "SD", "", "", "SD", "", "", "", oSettings)
                        CreatePartGeoBOM_CreatePart(strComment, strItemMasterPartNumber, "Vinyl Component", strProdCode, dOutboardLength, oSettings, oWindow, oAssembly, oSegs, oSelectedSeg, oInstructions)
                    Else
                        ' Height cancels out, so the value passed is -(1.03125 + 1.3125) =
                        ' -2.34375 for any height.
                        Dim dOutboardLength As Single = dWindowHeight - (1.03125 + 1.3125) - dWindowHeight
                        CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, "", "", "", "SD", "SD", "SD", "SD", "SD", "", "", "SD", "", "", "", oSettings)
                        CreatePartGeoBOM_CreatePart(strComment, strItemMasterPartNumber, "Vinyl Component", strProdCode, dOutboardLength, oSettings, oWindow, oAssembly, oSegs, oSelectedSeg, oInstructions)

                    End If

                    'Jambliner Closure Int Top MJ - Closure Top 
                    strItemMasterPartNumber = "B5815"
                    strProdCode = "Jambliner Closure"
                    strComment = BOM_CreatePartDescription(strProdCode & " Top Int MJ", "", "", strCurrentSegmentOrientation, False)
                    ' The closure is the only part here that carries the species instructions and
                    ' uses the interior finish as its Color, rather than the exterior colour.
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", strInteriorSpeciesDescription))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Interior Finish", strFinish))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Lookup_ItemMasters_Field2", strCoverSpecies))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", strFinish))

                    'TopSectionHeight  = CALC -10.625  * IF(SASHSPLIT='Cottage',0.4,0.6) + 4.125 - SASHLOCATION
                    'Instruction:  LENGTHCALC = TOPSECTIONHEIGHT - WINDOWHEIGHT        

                    If blnStandard Then
                        ' Cottage gives the top glass 40% of the height left after 10.625. For a
                        ' 60 high window: (60 - 10.625) × 0.4 = 19.75, closure height 19.75 +
                        ' 4.125 = 23.875, and length 23.875 - 60 = -36.125.
                        dTopGlassHeight = (dWindowHeight - 10.625) * 0.4
                        Dim dClosureHt As Single = dTopGlassHeight + 4.125
                        dLength = dClosureHt - dWindowHeight

                    ElseIf blnReverse Then
                        ' Reverse uses 60% instead. For a 60 high window: 49.375 × 0.6 = 29.625,
                        ' then 33.75, then a length of -26.25. Both branches overwrite
                        ' dTopGlassHeight, but they rewrite the same value on every segment.
                        dTopGlassHeight = (dWindowHeight - 10.625) * 0.6
                        Dim dClosureHt As Single = dTopGlassHeight + 4.125
                        dLength = dClosureHt - dWindowHeight

                    Else
                        ' For Custom or no split, the top glass height is still the glass(0) value
                        ' read at the start, because only the two branches above reassign it.
                        Dim dClosureHt As Single = dTopGlassHeight + 4.125
                        dLength = dClosureHt - dWindowHeight
                    End If

                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, "", "", "", "SD", "SD", "SD", "SD", "SD", "", "", "SD", "", "", "", oSettings)
                    ' The closure goes to the accessory pack assembly, not to the main assembly.
                    CreatePartGeoBOM_CreatePart(strComment, strItemMasterPartNumber, "Vinyl Component", strProdCode, dLength, oSettings, oWindow, oAccessoryPackAssembly, oSegs, oSelectedSeg, oInstructions)

                    'Filler - Hung only - See below.
                    'Jambliner Filler - 2" 
                    '(also can be called Single Hung Fillers)
                    If strMilenixWindowProductName = "Single Hung" Then
                        ' The filler is added only when the product name is exactly "Single Hung",
                        ' and it is created by lookup rather than by segment geometry.
                        strProdCode = "Single Hung Filler MJDH"
                        strComment = BOM_CreatePartDescription(strProdCode, "", "", strCurrentSegmentOrientation, False)
                        strItemMasterPartNumber = "BU381"
                        oInstructions.AddRange(AddBevelAndEdgeAngleInstructions(dLHBevelAngle, dRHBevelAngle))
                        oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", strColor))
                        oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", strFinishType))
                        oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", strColorCode))
                        oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", strColorAbbreviation))
                        oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", strColor_QA))

                        'Overall Sash Stile Length  =  Bottom Section Height + SASHGAP
                        'Instruction:  CUTLENGTH  = Overall Sash Stile Length

                        dSectionHt = DirectCast(oWindow.SubUnits, WindowList)(1).Height
                        ' The cut length is the bottom sub-unit's height plus 4.03125, so a 30
                        ' high bottom section gives 34.03125. It is passed as text through CStr.
                        dSashStileLength = (dSectionHt + 4.03125)
                        oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dSashStileLength)))
                        CreatePartByLookup(oAssembly, "Aluminum Extrusion", strItemMasterPartNumber, "BU381", strComment, 1, "", strProdCode, strProductFramePart, oInstructions, Nothing)
                    End If

                    'Flange Cover Exterior Top BU891 
                    strItemMasterPartNumber = "BU891"
                    strProdCode = "X-AL Flange Cvr Ext Top"
                    strComment = BOM_CreatePartDescription(strProdCode, "", "", strCurrentSegmentOrientation, False)
                    ' The top flange cover is always cut square with 0° at both ends, whatever the
                    ' segment's side.
                    oInstructions.AddRange(AddBevelAndEdgeAngleInstructions(0, 0))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", strColor))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", strFinishType))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", strColorCode))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", strColorAbbreviation))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", strColor_QA))

                    'Instruction:  LENGTHCALC = TOPSECTIONHEIGHT - WINDOWHEIGHT        

                    If blnStandard Then
                        ' Cottage and Reverse both use the 0.4 factor here. For a 60 high window:
                        ' 19.75 + 4.344 = 24.094, giving a length of -35.906.
                        Dim dFlangeTopHt As Single = (dWindowHeight - 10.625) * 0.4 + 4.344
                        dLength = dFlangeTopHt - dWindowHeight

                    ElseIf blnReverse Then
                        Dim dFlangeTopHt As Single = (dWindowHeight - 10.625) * 0.4 + 4.344
                        dLength = dFlangeTopHt - dWindowHeight

                    Else
                        ' With no Cottage or Reverse split, the cover reaches half the window
                        ' height less 0.9375. For a 60 high window that is 29.0625, giving a
                        ' length of -30.9375.
                        Dim dFlangeTopHt As Single = dWindowHeight / 2 - 0.9375
                        dLength = dFlangeTopHt - dWindowHeight
                    End If

                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, "", "", "", "SD", "SD", "SD", "SD", "SD", "", "", "SD", "", "", "", oSettings)
                    CreatePartGeoBOM_CreatePart(strComment, strItemMasterPartNumber, "Aluminum Extrusion", strProdCode, dLength, oSettings, oWindow, oAssembly, oSegs, oSelectedSeg, oInstructions)


                    'Flange Exterior - BU891
                    strItemMasterPartNumber = "BU891"
                    strProdCode = "X-AL Flange Cvr Ext"
                    strComment = BOM_CreatePartDescription(strProdCode, "", "", strCurrentSegmentOrientation, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", strColor))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", strFinishType))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", strColorCode))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", strColorAbbreviation))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", strColor_QA))

                    ' This cover follows the top sub-unit's actual height, so it does not depend
                    ' on the split flags. A 28 high top section in a 60 high window gives 32.375 -
                    ' 60 = -27.625.
                    dSectionHt = DirectCast(oWindow.SubUnits, WindowList)(0).Height
                    Dim dFlangeHt As Single = dSectionHt + 4.375
                    dLength = dFlangeHt - dWindowHeight
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, "", "", "", "SD", "SD", "SD", "SD", "SD", "", "", "SD", "", "", "", oSettings)
                    CreatePartGeoBOM_CreatePart(strComment, strItemMasterPartNumber, "Aluminum Extrusion", strProdCode, dLength, oSettings, oWindow, oAssembly, oSegs, oSelectedSeg, oInstructions)


                    'Flange Inboard - BU892
                    strItemMasterPartNumber = "BU892"
                    strProdCode = "X-AL Flng Inboard Ext MJ"
                    strComment = BOM_CreatePartDescription(strProdCode, "", "", strCurrentSegmentOrientation, False)
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color", strColor))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Finish Type", strFinishType))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Milenix Color Code", strColorCode))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color Abbreviation", strColorAbbreviation))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Color_QA", strColor_QA))
                    oInstructions.AddRange(AddBevelAndEdgeAngleInstructions(dLHBevelAngle, dRHBevelAngle))

                    ' This flange is measured against the selected segment's own CompLength, not
                    ' the window height. It starts from the bottom glass height plus 3.625.
                    Dim dBottomSgHt As Single = dBottomGlassHeight + 3.625
                    dLength = dBottomSgHt - oSelectedSeg.CompLength
                    ' These settings pass "SD" in only two positions, fewer than the jambliner and
                    ' cover parts. The same pattern is used for both flange inserts below.
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSettings)
                    ' The inboard flange goes to the accessory pack assembly, like the closure.
                    CreatePartGeoBOM_CreatePart(strComment, strItemMasterPartNumber, "Aluminum Extrusion", strProdCode, dLength, oSettings, oWindow, oAccessoryPackAssembly, oSegs, oSelectedSeg, oInstructions)

                    ' 52. BOM - L - Inboard Flange Insert (B5814)- Flange In Brd PVC Insert
                    ' 53. BOM - L - Outboard Flange Insert (B5814)- Flange Out Brd PVC Insert
                    strItemMasterPartNumber = "B5814"

                    'Inboard Flange Insert Standard - FLANGE IN BRD PVC
                    'CL - X = TOPSECTIONHEIGHT - cutWindowHeight
                    strProdCode = "FLANGE IN BRD PVC"
                    strComment = BOM_CreatePartDescription(strProdCode, "", "", strCurrentSegmentOrientation, False)
                    oInstructions.AddRange(AddBevelAndEdgeAngleInstructions(dLHBevelAngle, dRHBevelAngle))
                    If blnStandard Then
                        ' Cottage gives the inboard insert the 60% share. For a 60 high window:
                        ' 29.625 + 2.906 = 32.531, giving a length of -27.469. Reverse uses 40%,
                        ' giving 22.656 and a length of -37.344.
                        Dim dInsertHt As Single = (dWindowHeight - 10.625) * 0.6 + 2.906
                        dLength = dInsertHt - dWindowHeight

                    ElseIf blnReverse Then
                        Dim dInsertHt As Single = (dWindowHeight - 10.625) * 0.4 + 2.906
                        dLength = dInsertHt - dWindowHeight

                    Else
                        Dim dInsertHt As Single = 0
                        ' For a 60 high window: 30 - 2.4375 = 27.5625, giving a length of
                        ' -32.4375.
                        dInsertHt = dWindowHeight / 2 - 2.4375
                        dLength = dInsertHt - dWindowHeight
                    End If

                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSettings)
                    CreatePartGeoBOM_CreatePart(strComment, strItemMasterPartNumber, "Vinyl Component", strProdCode, dLength, oSettings, oWindow, oAssembly, oSegs, oSelectedSeg, oInstructions)

                    'Outboard Flange Insert Standard - FLANGE OUT BRD PVC
                    '<*IF SASHSPLIT='Cottage'*>CALC -27*.6 + 3.343 - SASHLOCATION<*ELSE*><*IF SASHSPLIT='Reverse'*>CALC -27*.4 + 3.343 - SASHLOCATION<*ELSE*>CALC +SASHLOCATION + 3.343 - WINDOWHEIGHT<*ENDIF*><*ENDIF*>
                    'CL - X = TOPSECTIONHEIGHT - cutWindowHeight
                    strItemMasterPartNumber = "B5814"
                    strProdCode = "FLANGE OUT BRD PVC"
                    strComment = BOM_CreatePartDescription(strProdCode, "", "", strCurrentSegmentOrientation, False)
                    oInstructions.AddRange(AddBevelAndEdgeAngleInstructions(dLHBevelAngle, dRHBevelAngle))
                    If blnStandard Then
                        ' The outboard insert follows the same split rules as the inboard one,
                        ' with a 3.343 offset. For a 60 high window, Cottage gives 32.968 and a
                        ' length of -27.032, and Reverse gives 23.093 and a length of -36.907.
                        Dim dInsertHt As Single = (dWindowHeight - 10.625) * 0.6 + 3.343
                        dLength = dInsertHt - dWindowHeight

                    ElseIf blnReverse Then
                        Dim dInsertHt As Single = (dWindowHeight - 10.625) * 0.4 + 3.343
                        dLength = dInsertHt - dWindowHeight

                    Else
                        Dim dInsertHt As Single = 0
                        ' For a 60 high window: 30 - 2 = 28, giving a length of -32.
                        dInsertHt = dWindowHeight / 2 - 2
                        dLength = dInsertHt - dWindowHeight
                    End If

                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, 0, 0, 0, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oSettings)
                    CreatePartGeoBOM_CreatePart(strComment, strItemMasterPartNumber, "Vinyl Component", strProdCode, dLength, oSettings, oWindow, oAssembly, oSegs, oSelectedSeg, oInstructions)

                    'Jambliner Hardware Insert - INSTALL THE FOAM PLUG AT THE SILL
                    strProdCode = "FOAM PLUG SILL JMBLNR MJ"
                    strComment = BOM_CreatePartDescription(strProdCode, "", "", strCurrentSegmentOrientation, False)
                    strItemMasterPartNumber = "BFMMJ"
                    ' From here on, parts are created by lookup with a fixed quantity and no
                    ' computed length. The third argument gives the family and the fourth the item
                    ' looked up.
                    CreatePartByLookup(oAssembly, "Foam,Rubber- Majesta DH", strItemMasterPartNumber, "5145600", strComment, 1, "", strProdCode, strProductFramePart, oInstructions, Nothing)

                    'Bumper Stop - For  the bumper stop at the top of the sash
                    strProdCode = "TOP SASH BUMPER STOP MJ"
                    strComment = BOM_CreatePartDescription(strProdCode, "", "", strCurrentSegmentOrientation, False)
                    strItemMasterPartNumber = "BHDMJ"
                    ' The bumper stop and its screw go to the accessory pack. The foam plug and
                    ' weatherstrip go to the main assembly.
                    CreatePartByLookup(oAccessoryPackAssembly, "Hardware Majesta DH", strItemMasterPartNumber, "5147360", strComment, 1, "", strProdCode, strProductFramePart, oInstructions, Nothing)

                    'Jambliner Hardware Insert - Fasteners for the bumper stop
                    strProdCode = "SCR 8 X 1 PFHTEK 410"
                    strComment = BOM_CreatePartDescription(strProdCode, "", "", strCurrentSegmentOrientation, False)
                    strItemMasterPartNumber = "BFS"
                    CreatePartByLookup(oAccessoryPackAssembly, "Fastener", strItemMasterPartNumber, "5084600", strComment, 1, "", strProdCode, strProductFramePart, oInstructions, Nothing)

                    'SASH WEATHERSTRIP BOTTOM CENTER JMBLNR MJ2
                    strProdCode = "WSTP PILE CTR JBLNR MJ2.5"
                    strComment = BOM_CreatePartDescription(strProdCode, "", "", strCurrentSegmentOrientation, False)
                    strItemMasterPartNumber = "B5820"
                    CreatePartByLookup(oAssembly, "Weatherstrip", strItemMasterPartNumber, "5144550", strComment, 1, "", strProdCode, strProductFramePart, oInstructions, Nothing)
                    'C. SASH STOP BLOCK MJ DH (6314)
                    strProdCode = "SASH STOP BLOCK MJDH"
                    strComment = BOM_CreatePartDescription(strProdCode, "", "", strCurrentSegmentOrientation, False)
                    strItemMasterPartNumber = "6314"
                    'Subbing InteriorSpecies for the value returned by the Return Interior Species lookup since that is what should be set to change
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", strInteriorSpeciesDescription))
                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Interior Finish", strFinish))

                    'Answer 4 is used with most models with a 3 1/8 inch sash stock. Answer 26 is used with certain models with a 3 1/2 inch sash stock.
                    If dWindowHeight <= 125 Then
                        ' The threshold is 125 window height units. At or below it the stop block
                        ' gets cut-length answer 4, and above it the answer is 26.
                        dSashStileLength = 4
                    Else
                        dSashStileLength = 26
                    End If

                    oInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", CStr(dSashStileLength)))
                    CreatePartByLookup(oAssembly, "Wood Part", strItemMasterPartNumber, "6314", strComment, 1, "", strProdCode, strProductFramePart, oInstructions, Nothing)


                    strProdCode = "Air Dam"
                    strComment = BOM_CreatePartDescription(strProdCode, "", "", strCurrentSegmentOrientation, False)
                    strItemMasterPartNumber = "BHDMJ"
                    ' The air dam and its screws are the only parts here with a quantity of 2 per
                    ' side segment.
                    CreatePartByLookup(oAccessoryPackAssembly, "Hardware Majesta DH", strItemMasterPartNumber, "5146000", strComment, 2, "", strProdCode, strProductFramePart, oInstructions, Nothing)

                    'Fastener for the air dam
                    strProdCode = "SCR 7 X 3/4 PPHSMS"
                    strComment = BOM_CreatePartDescription(strProdCode, "", "", strCurrentSegmentOrientation, False)
                    strItemMasterPartNumber = "BFS"
                    CreatePartByLookup(oAccessoryPackAssembly, "Fastener", strItemMasterPartNumber, "5024380", strComment, 2, "", strProdCode, strProductFramePart, oInstructions, Nothing)

                End If
            Next

        End If
        ' Sorting runs whatever the window style, so it also runs when no parts were added.
        oAssembly.Parts.Sort()
    End Sub

End Class
