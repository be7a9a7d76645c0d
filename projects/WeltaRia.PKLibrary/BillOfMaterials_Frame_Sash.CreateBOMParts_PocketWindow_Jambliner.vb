' Builds the jamb-liner bill-of-materials parts for a pocket window by walking the window's
' component segments and adding parts to the multilevel assembly. It first reads configuration
' answers, glass heights and species/finish/colour data, and seeds the assembly's colour
' instructions. Each left and right side segment then gets three extruded parts (jambliner,
' closure, outboard flange), an inboard flange and five lookup parts (limit stop, screw, three
' weatherstrips). One instruction list is shared by every part created, so later parts inherit
' everything added for earlier ones. The assembly's part list is sorted once at the end.
Imports TormeVex
Imports System.Data.OleDb
Imports WeltaRia
Imports System.Math

Partial Public Class BillOfMaterials_Frame_Sash : Inherits VSAPKLibrary

#Region " Bill of Material "

#Region "Parts"

#Region "Create Associations"


#End Region

#Region "Create Parts"


    Private Sub CreateBOMParts_PocketWindow_Jambliner(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs() As CompSegment)
        Dim oVSACommon As VSACommon = DirectCast(oWindow.ParentCommon(), VSACommon)
        Dim bUltraSeries As Boolean = (oWindow.SeriesName.ToString = "Ultra Series")
        ' Only the product name returned here decides whether any part is created; the series flag
        ' and most answer values read below do not affect the parts.
        Dim sProdSeries As String = CustomString("ReturnWindowProductName", Nothing, oWindow)

#Region " Window Dimensions "
        'get answer set values
        Dim sAnswer As String
        Dim sPerformance As String
        sAnswer = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        sPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")
        Dim sProductType As String
        Dim sJamblinerCoverFinish As String
        Dim sJamblinerCoverSpecies As String
        Dim sFrameJamblinerType As String
        sProductType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessaries", "Jambliner")
        sJamblinerCoverSpecies = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Jambliner Cover")
        Dim sVertWeatherstripColor As String = GetQuestionCurrentBackEndValue(oWindow, _
         "Species-Finish-Color", "Vertical Weatherstrip Color")

        ' Requires glass entries at index 0 and 1; index 0 drives the jambliner, closure and first
        ' bulb lengths, index 1 drives the inboard flange offset and the weatherstrip lengths.
        Dim dPocketAssyHeight As Single = oWindow.glass(0).Height
        Dim dmdnrAssyHeight As Single = oWindow.glass(1).Height
        ' Created once and never cleared, so each part receives every instruction added before it,
        ' including those from the previous side segment.
        Dim oMultiBomInstructionList As New MultilevelBomInstructionList
        ' The special code is passed unchanged to every lookup part created below.
        Dim sSpecialCode As String = CustomString("ReturnProductSequenceCodeFrame", DirectCast(oWindow.ParentCommon, VSACommon), oWindow)

        'sets insts for exterior color, interior color etc and pass them back to the calling code
        ' so they can be added to each piece of jamb liner
        AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)
        Dim sExteriorColor As String = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
        Dim sFinishType As String = GetInstructionValues(oAssembly.Instructions("Finish Type"))
        Dim sInteriorColor As String = GetInstructionValues(oAssembly.Instructions("Interior Species"))

        ' Exterior data supplies the flange colour code, abbreviation and QA values; interior data
        ' supplies the finish used on the closure.
        Dim oKSFCExterior As MilenixSpeciesFinishColorInfo = _
                GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        Dim oKSFCInterior As MilenixSpeciesFinishColorInfo = _
                GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)

#End Region

#Region " Create Parts "
        Dim sMilenixColorCode As String = oKSFCExterior.ColorCode
        Dim sColorAbbr As String = oKSFCExterior.ColorAbbreviation
        Dim sColorQA As String = oKSFCExterior.Color_QA
        Dim sFinish As String = oKSFCInterior.ColorFinish

        Dim sFPFinish As String = oKSFCExterior.ColorFinish

        ' The cover species comes from the interior species and is used only when the jambliner
        ' cover is not White Vinyl.
        Dim sCoverSpecies As String = CreateBOMParts_Hung_Jambliner_GetCoverSpeciesFromFrameSpecies(sInteriorColor)
        Dim sVertWeatherstripFinish As String
        sVertWeatherstripFinish = sFinish


        ' Reassigns only the local array reference; the caller's array variable is left unchanged
        ' because the parameter is ByVal.
        oSegs = RotateCompSegments(oSegs)

        ' now loop through each comp segment information for that unit
        Dim oCompSeg As CompSegment
        Dim olastCompSeg As CompSegment
        Dim onextCompSeg As CompSegment
        Dim ndx As Integer
        Dim ndxMinusOne As Integer
        Dim ndxPlusOne As Integer
        Dim sOrientation As String
        Dim sOrientationBefore As String
        Dim sOrientationAfter As String
        Dim dPartLength As Single
        Dim sDescription As String = ""
        Dim sPartNameClassification As String = ""
        Dim sPartNameType As String = ""
        Dim sPartNumber As String = ""
        Dim dPartOffset As Single
        Dim dQuantity As Single = 0
        Dim dCutLength As Single = 0
        Dim oCS As CompSettings = Nothing
        Dim dWidth As Single = 0
        Dim dBevelAngle As Single = 0.0
        Dim dEdgeAngle As Single = 0.0

        ' An empty segment array skips the loop and only the final sort runs.
        For ndx = 0 To oSegs.Length - 1
            oCompSeg = oSegs(ndx)
            sOrientation = (oCompSeg.Orientation.ToString())
            ' Neighbours wrap around: with 4 segments, index 0 gets previous 3 and next 1, and
            ' index 3 gets previous 2 and next 0.
            ndxMinusOne = ndx - 1

            If ndxMinusOne < 0 Then
                ndxMinusOne = oSegs.Length - 1
            End If

            olastCompSeg = oSegs(ndxMinusOne)
            sOrientationBefore = (olastCompSeg.Orientation.ToString())

            ndxPlusOne = ndx + 1

            If ndxPlusOne > oSegs.Length - 1 Then
                ndxPlusOne = 0
            End If

            onextCompSeg = oSegs(ndxPlusOne)
            sOrientationAfter = (onextCompSeg.Orientation.ToString())

            Dim dInstLength As Object
            ' Becomes the bevel angle on a LeftSide segment and the edge angle on a RightSide
            ' segment; any other orientation leaves both at zero.
            dInstLength = 14

            dBevelAngle = 0.0
            dEdgeAngle = 0.0

            If sOrientation = "LeftSide" Then
                dBevelAngle = dInstLength
                dEdgeAngle = 0.0
            ElseIf sOrientation = "RightSide" Then
                dBevelAngle = 0.0
                dEdgeAngle = dInstLength
            Else
                dBevelAngle = 0.0
                dEdgeAngle = 0.0
            End If

            ' Reset per segment so values from the previous side cannot carry over.
            dPartLength = 0.0
            dQuantity = 0.0
            dPartOffset = 0.0
            dCutLength = 0.0
            dWidth = 0.0

            ' Segments other than the left and right sides produce no parts, and no product other
            ' than Pocket Window produces any.
            If (sProdSeries = "Pocket Window") AndAlso ((sOrientation = "LeftSide") Or (sOrientation = "RightSide")) Then
                sPartNameClassification = "B5153"
                sDescription = "Jambliner"
                sPartNumber = BOM_CreatePartDescription(sDescription, , , sOrientation)
                ' Example: a pocket glass height of 30 gives 32.375, recorded as the TSlot
                ' location rather than passed as a length.
                dCutLength = CSng(dPocketAssyHeight + 2.375)
                oMultiBomInstructionList.Add(New MultilevelBomInstruction("TSlot Location", dCutLength))
                ' MLB Inst
                oMultiBomInstructionList.AddRange(AddBevelAndEdgeAngleInstructions(dBevelAngle, dEdgeAngle))
                ' The same six "SD" positions are used for the jambliner, closure and outboard
                ' flange; the inboard flange below sets only two.
                CreatePartGeoBOM_GetCompSettings(, , , , , , , , , , , "SD", "SD", "SD", "SD", "SD", _
                    , , "SD", , , , oCS)

                ' all these parts getting create only for pocket window

                CreatePartGeoBOM_CreatePart(sPartNumber, sPartNameClassification, "Vinyl Component", _
                sDescription, -1.78125, oCS, oWindow, oAssembly, oSegs, oCompSeg, oMultiBomInstructionList)


                ' create pocket window closure
                sPartNameClassification = "B5154"
                sDescription = "Jambliner Closure"
                oMultiBomInstructionList.Add(New MultilevelBomInstruction("Interior Species", sInteriorColor))
                oMultiBomInstructionList.Add(New MultilevelBomInstruction("Interior Finish", sFinish))

                ' White Vinyl covers look up the item by "White" and build the description from
                ' the cover species; other covers use the species mapped from the interior species
                ' plus the interior finish.
                If sJamblinerCoverSpecies = "White Vinyl" Then
                    oMultiBomInstructionList.Add(New MultilevelBomInstruction("Lookup_ItemMasters_Field2", "White"))
                    oMultiBomInstructionList.Add(New MultilevelBomInstruction("Color", sFinish))
                    sPartNumber = BOM_CreatePartDescription(sDescription, , sJamblinerCoverSpecies, sOrientation)
                Else
                    oMultiBomInstructionList.Add(New MultilevelBomInstruction("Lookup_ItemMasters_Field2", sCoverSpecies))
                    oMultiBomInstructionList.Add(New MultilevelBomInstruction("Color", sFinish))
                    sPartNumber = BOM_CreatePartDescription(sDescription, sCoverSpecies, sFinish, sOrientation)
                End If

                ' This length feeds only the offset below and is not passed to the part directly.
                dCutLength = (dPocketAssyHeight + 2.3125)
                Dim dcloseroffset As Single
                Dim dWindowHeight As Single = oWindow.Height
                ' Example: pocket glass 30 and window height 60 give 32.3125 - 60 = -27.6875.
                dcloseroffset = dCutLength - dWindowHeight
                CreatePartGeoBOM_GetCompSettings(, , , , , , , , , , , "SD", "SD", "SD", "SD", "SD", _
                    , , "SD", , , , oCS)

                CreatePartGeoBOM_CreatePart(sPartNumber, sPartNameClassification, "Vinyl Component", _
                sDescription, dcloseroffset, oCS, oWindow, oAssembly, oSegs, oCompSeg, oMultiBomInstructionList)

                ' now need to create outboard flange

                sPartNameClassification = "BU336"
                sDescription = "Outboard Flange"
                sPartNumber = BOM_CreatePartDescription(sDescription, , , sOrientation)

                ' MLB Inst
                oMultiBomInstructionList.AddRange(AddBevelAndEdgeAngleInstructions(dBevelAngle, dEdgeAngle))
                ' These colour instructions are added after the bevel/edge instructions, so both
                ' groups reach the outboard flange and every later part.
                oMultiBomInstructionList.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
                oMultiBomInstructionList.Add(New MultilevelBomInstruction("Color", sExteriorColor))
                oMultiBomInstructionList.Add(New MultilevelBomInstruction("Milenix Color Code", sMilenixColorCode))
                oMultiBomInstructionList.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbr))
                oMultiBomInstructionList.Add(New MultilevelBomInstruction("Color_QA", sColorQA))

                'now outer jamb liner cover outboard flange
                Dim border As Single = CSng(dWindowHeight - 1.53125)
                Dim ioboffset As Single
                ' Height cancels out, so the offset is always -1.53125; for a 60 high window,
                ' 58.46875 - 60.
                ioboffset = border - dWindowHeight
                CreatePartGeoBOM_GetCompSettings(, , , , , , , , , , , "SD", "SD", "SD", "SD", "SD", _
                    , , "SD", , , , oCS)
                CreatePartGeoBOM_CreatePart(sPartNumber, sPartNameClassification, "Aluminum Extrusion", _
                sDescription, ioboffset, oCS, oWindow, oAssembly, oSegs, oCompSeg, oMultiBomInstructionList)

                sPartNameClassification = "BU339"
                sDescription = "Inboard Flange"
                sPartNumber = BOM_CreatePartDescription(sDescription, , , sOrientation)
                ' MLB Inst
                oMultiBomInstructionList.AddRange(AddBevelAndEdgeAngleInstructions(dBevelAngle, dEdgeAngle))
                Dim oWin As AWindow
                Dim dBottomGlassEndY As Single
                ' Only the first sub-unit named "Bottom Glass" is read; the loop exits after one
                ' item.
                For Each oWin In CommonConstants.FindSubUnits(oWindow, "Bottom Glass")
                    dBottomGlassEndY = oWin.EndY
                    Exit For
                Next
                Dim dlrAssyHeight As Single = DirectCast(oWindow.SubUnits, WindowList)(0).Height
                ' 27 / 8 is 3.375; with a second glass height of 25 this gives 28.375.
                Dim dwidthoflrunitadded As Object = (dmdnrAssyHeight + (27 / 8))
                ' Example: StartY 0, EndY 60 and the 28.375 above give 0 - (60 - 28.375) =
                ' -31.625.
                Dim dmidrailoffset As Single = oWindow.StartY - (oWindow.EndY - dwidthoflrunitadded)
                oMultiBomInstructionList.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
                oMultiBomInstructionList.Add(New MultilevelBomInstruction("Color", sExteriorColor))
                oMultiBomInstructionList.Add(New MultilevelBomInstruction("Milenix Color Code", sMilenixColorCode))
                oMultiBomInstructionList.Add(New MultilevelBomInstruction("Color Abbreviation", sColorAbbr))
                oMultiBomInstructionList.Add(New MultilevelBomInstruction("Color_QA", sColorQA))

                ' now create inboard flange
                CreatePartGeoBOM_GetCompSettings(, , , , , , , , , , , "SD", , , , , , _
                                , "SD", , , , oCS)

                ' Uses the comp settings from the two-"SD" call above, unlike the three extrusions
                ' before it.
                CreatePartGeoBOM_CreatePart(sPartNumber, sPartNameClassification, "Aluminum Extrusion", _
                       sDescription, dmidrailoffset, oCS, oWindow, oAssembly, oSegs, oCompSeg, oMultiBomInstructionList)

                sPartNameClassification = "BHDDH"
                sDescription = "SASH LIMIT STOP STRDH"
                sPartNumber = BOM_CreatePartDescription(sDescription, , , sOrientation)
                ' Lookup parts take a category, classification and item code with quantity 1, one
                ' set per side segment.
                CreatePartByLookup(oAssembly, "FOAM,RUBBER-DOUBLE HUNG", sPartNameClassification, _
                "5150210", sPartNumber, 1, String.Empty, sDescription, sSpecialCode, oMultiBomInstructionList)
                ' SCREW
                sPartNameClassification = "BFS"
                sDescription = "Screw"
                sPartNumber = BOM_CreatePartDescription(sDescription, , , sOrientation)
                CreatePartByLookup(oAssembly, "Fastener", sPartNameClassification, _
                "5026020", sPartNumber, 1, String.Empty, sDescription, sSpecialCode, oMultiBomInstructionList)
                ' BULB SCHL CTR BG
                sPartNameClassification = "B5150"
                sDescription = "BULB SCHL OFF/CTR BG 12'"
                sPartNumber = BOM_CreatePartDescription(sDescription, , , sOrientation)
                ' Example: pocket glass 30 and second glass 25 give 32.5625 + 28.3125 = 60.875.
                dCutLength = CSng((dPocketAssyHeight + 2.5625) + (dmdnrAssyHeight + 3.3125))
                oMultiBomInstructionList.Add(New MultilevelBomInstruction("Cut Length", dCutLength))
                CreatePartByLookup(oAssembly, "Weatherstrip", sPartNameClassification, _
                "5146070", sPartNumber, 1, String.Empty, sDescription, sSpecialCode, oMultiBomInstructionList)
                ' BULB WSTR ETC
                sPartNameClassification = "B5156"
                sDescription = "BULB WSTP W/ L-BASE STR"
                sPartNumber = BOM_CreatePartDescription(sDescription, , , sOrientation)
                ' Example: a second glass height of 25 gives 28.5.
                dCutLength = (dmdnrAssyHeight + 3.5)
                oMultiBomInstructionList.Add(New MultilevelBomInstruction("Cut Length", dCutLength))
                CreatePartByLookup(oAssembly, "Weatherstrip", sPartNameClassification, _
                "5146840", sPartNumber, 1, String.Empty, sDescription, sSpecialCode, oMultiBomInstructionList)
                ' FPFM Metal DH
                sPartNameClassification = "BFMMD"
                sDescription = "WSTP PILE CLEAR FIN MDH"
                sPartNumber = BOM_CreatePartDescription(sDescription, , , sOrientation)
                ' Fixed length, independent of the window size; it is added after the two earlier
                ' Cut Length entries, which stay in the list.
                dCutLength = 12.41 - 2.56 ' 9.85
                oMultiBomInstructionList.Add(New MultilevelBomInstruction("Cut Length", dCutLength))
                CreatePartByLookup(oAssembly, "Weatherstrip", sPartNameClassification, _
                "5145370", sPartNumber, 1, String.Empty, sDescription, sSpecialCode, oMultiBomInstructionList)
            End If
        Next
        ' Runs once after every segment is processed, so the parts of both sides end up in one
        ' sorted order.
        oAssembly.Parts.Sort()
#End Region
    End Sub
#End Region
#End Region

#End Region

End Class
