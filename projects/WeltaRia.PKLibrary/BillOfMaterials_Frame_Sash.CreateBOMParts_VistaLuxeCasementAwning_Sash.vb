' Builds the sash bill of materials for one window, adding wood, aluminum, weatherstrip, filler,
' bracket and hardware parts to a multilevel BOM assembly. Species, finish and colour values are
' first written onto the assembly as instructions and then read back. Those values, the unit's
' configuration answers and two flags derived from them decide the part numbers and geometry for
' each rotated sash segment. Each part is made by filling the shared instruction list and
' component settings and then calling a create routine. Fixed hardware keys are added once after
' the loop, and the parts list is then sorted.
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.ClassLibrary
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports Microsoft.VisualBasic
Imports ZALDETIA.Interface
Imports ZALDETIA.WindowClassLibrary


Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary


#Region "10.2 Vista Luxe (Casement/Awning/Fixed)"

    ''' <summary>
    ''' Walks every segment in oSegs and adds that segment's parts to oAssembly; oSegs is reassigned
    ''' locally to its rotated form, so the caller's array variable is not replaced.
    ''' </summary>
    Private Sub CreateBOMParts_VistaLuxeCasementAwning_Sash(ByVal oWindow As AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oSegs() As CompSegment)
        Dim oCommon As VSACommon = oWindow.ParentCommon
        Dim oFoundGlass As AWindow = Nothing ' Used for Glazing beads

        ' The custom value is negated, so a returned 0.25 becomes -0.25 here; this offset is then
        ' added to part geometry and to side cut lengths.
        Dim SillOffSet As Single = -CSSharedFunctions.CustomValue("ReturnFloorSillOffset", oWindow.ParentCommon, oWindow)

        ' One instruction list is reused for every part in this method; values are added to it
        ' just before each create call that receives it.
        Dim oCS As New TormeVex.MultilevelBomInstructionList

        Dim sSashSpecies As String
        Dim SashSC, INTSPEC, EXTSPEC, EXTCOL As String
        Dim FinType, StyleHingesOnSash, FrameStyle, BackRail As String
        Dim Hardware As String
        Dim Vintage As String
        Dim SashEXTCC, SashEXTCA, SashEXTQA As String

        ' Sequence code passed to every part created by lookup (weatherstrip, bracket and hardware
        ' keys).
        Dim SC As String = CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)
        sSashSpecies = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Species", True, "")

        Dim oChild As WeltaRia.AWindow = Nothing
        ' Only the first Glass sub-unit is kept; if there is none, oFoundGlass stays Nothing and
        ' is passed on that way to the species setup and the glazing bead lookup.
        For Each oChild In FindSubUnits(oWindow, "Glass")
            oFoundGlass = oChild
            Exit For
        Next

        ' This must run before the reads below, because the Sash, Interior, Exterior, Color and
        ' Finish Type instructions are read back from oAssembly right after it.
        AddSpeciesFinishAssemblyInstructions_WindowSash(oFoundGlass, oAssembly)

        SashSC = GetInstructionValues(oAssembly.Instructions("Sash Species"))
        INTSPEC = GetInstructionValues(oAssembly.Instructions("Interior Species"))
        EXTSPEC = GetInstructionValues(oAssembly.Instructions("Exterior Species"))
        EXTCOL = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
        FinType = GetInstructionValues(oAssembly.Instructions("Finish Type"))

        StyleHingesOnSash = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        FrameStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Style", True, "")
        BackRail = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Stop Profile", True, "")
        Vintage = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True, "")
        Hardware = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True, "")

        Dim Marvel As Boolean = False
        ' Either the operator hardware or the matching square stop profile turns on the extra
        ' Marvel suffix and the sill filler parts.
        If Hardware = "Marvel Electronic Operator" Or BackRail = "Square (Match Marvel Operator)" Then Marvel = True

        Dim UnderLapColor As Boolean = True
        ' Any of the listed vintages, or the Accent frame style, turns this off. That changes the
        ' interior and cover part choice and their settings, and drops the rounding group
        ' instruction.
        If Vintage = "Pre-#614" Or Vintage = "Pre-#315" Or Vintage = "#315" Or Vintage = "Pre-#618" Or FrameStyle = "Accent" Then UnderLapColor = False

        ' Only the exterior colour record supplies code, abbreviation and QA values; the interior
        ' record contributes just its finish.
        Dim oExtExtCol As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True)
        Dim oExtIntCol As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True)
        SashEXTCC = oExtExtCol.ColorCode
        SashEXTCA = oExtExtCol.ColorAbbreviation
        SashEXTQA = oExtExtCol.Color_QA

        Dim Finish As String = oExtIntCol.ColorFinish
        Dim sSashEXTCol As String = oExtExtCol.ColorFinish


        Dim PartNumber As String = ""
        Dim ProdName As String = ""
        Dim StoredDesc As String = ""
        Dim BOMDesc As String = ""

        Dim CutLength As Single = 0.0

        Dim oCompSettings As New CompSettings

        'INTERIOR SASH:

        Dim dESLEF As Single = 0.0   'dESLEF = Direction Extrusion Short End of Left Side Face 
        Dim dESREF As Single = 0.0   'dESREF = Direction Extrusion Short End of Right Side Face 
        Dim dSEF As Single = 0.0   'dSEF = Direction Short End Face
        Dim dSBdE As Single = 0.0   'dSBdE = Direction of Sash Butt door End

        Dim dESHF As Single = 0.0   'dESHF = Direction Extrusion Short End of Head Face 
        Dim dESFF As Single = 0.0   'dESFF = Direction Extrusion Short End of Foot Face 

        Dim DirExtCutLength As Single = 0.0
        Dim FillerLength As Single = 0.0
        Dim BracketLength As Single = 0.0


        ' Segments are rotated before the loop, so every Orientation read below comes from the
        ' rotated set.
        oSegs = RotateCompSegments(oSegs)

        For Each oSeg As CompSegment In oSegs

            Dim Orient As String = oSeg.Orientation.ToString

            ' Reset for each segment, so a frame style with no matching case yields part "9999"
            ' rather than the previous segment's number.
            PartNumber = "9999"

            ' Hinging "S" builds an interior stop and, later in the loop, a glass bracket; any
            ' other hinging value builds rails and stiles.
            Select Case StyleHingesOnSash
                Case "S"

                    StoredDesc = "Interior Stop"

                    Select Case FrameStyle
                        Case "Accent"
                            PartNumber = "4179"
                        Case "Accent Plus", "Accent 2.0", "Flush"
                            PartNumber = "4180"
                    End Select

                    ' The stop defaults to Pine and uses the interior species only when the
                    ' species answer is "Visible and Non Visible".
                    ProdName = "Pine"
                    If sSashSpecies = "Visible and Non Visible" Then
                        ProdName = INTSPEC
                    End If

                    BOMDesc = BOM_CreatePartDescription(StoredDesc, ProdName, "", Orient, False)

                    ' Head and sill pieces get their offsets in the first and third arguments;
                    ' sides get them in the second and fourth.
                    If Orient = "Head" Or Orient = "Sill" Then
                        CreatePartGeoBOM_GetCompSettings(0.75, 0.0, 0.75, 0.0, -0.875 + SillOffSet, -0.890625, -0.875, -0.890625, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSettings)
                    Else
                        CreatePartGeoBOM_GetCompSettings(0.0, 0.75, 0.0, 0.75, -0.671875 + SillOffSet, -0.875, -0.671875, -0.875, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSettings)
                    End If

                    oCS.Add(New MultilevelBomInstruction("Interior Species", ProdName))
                    oCS.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                    oCS.Add(New MultilevelBomInstruction("Sash Species", SashSC))
                    oCS.Add(New MultilevelBomInstruction("Color", Finish))

                    CreatePartGeoBOM_CreatePart(BOMDesc, PartNumber, "Wood Part", StoredDesc, 0.0, oCompSettings, oWindow, oAssembly, oSegs, oSeg, oCS)

                ' Head and Sill become rails and the two sides become stiles, all in the interior
                ' species.
                Case Else
                    ProdName = INTSPEC
                    Select Case Orient
                        Case "Head", "Sill"
                            StoredDesc = "Rail"
                        Case "LeftSide", "RightSide"
                            StoredDesc = "Stile"
                    End Select

                    Select Case FrameStyle
                        Case "Accent"
                            PartNumber = "1092"
                        Case "Accent Plus", "Accent 2.0", "Flush"
                            ' Accent Plus, Accent 2.0 and Flush choose 1093 when the underlap
                            ' colour applies and 1158 otherwise.
                            If UnderLapColor = True Then
                                PartNumber = "1093"
                            Else
                                PartNumber = "1158"
                            End If
                    End Select

                    Dim sPlus As String = ""

                    ' Stile suffixes mirror by side. For example, hinging "L" with Marvel on gives
                    ' the left stile "Stile (Hinge)(Marvel)" and the right stile "Stile
                    ' (Lock)(Marvel)". Rails get no suffix.
                    Select Case Orient
                        Case "LeftSide"
                            Select Case StyleHingesOnSash
                                Case "L"
                                    sPlus = "(Hinge)"
                                Case "R"
                                    sPlus = "(Lock)"
                                Case "V"
                                    sPlus = "(Venting)"
                            End Select
                            If Marvel Then sPlus += "(Marvel)"

                        Case "RightSide"
                            Select Case StyleHingesOnSash
                                Case "L"
                                    sPlus = "(Lock)"
                                Case "R"
                                    sPlus = "(Hinge)"
                                Case "V"
                                    sPlus = "(Venting)"
                            End Select
                            If Marvel Then sPlus += "(Marvel)"
                    End Select

                    ' The space is added only when there is a suffix, so a rail description ends
                    ' with no trailing blank.
                    If sPlus <> "" Then sPlus = " " & sPlus

                    BOMDesc = BOM_CreatePartDescription(StoredDesc & sPlus, ProdName, "", Orient, True)

                    ' With the underlap colour, all four sides share one uniform setting and a
                    ' 3.6875 rounding group. Without it, the same offsets are kept but the end
                    ' codes differ for head/sill and sides.
                    If UnderLapColor Then
                        Dim dRoundGroup As Single = 3.6875
                        oCS.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", dRoundGroup))
                        CreatePartGeoBOM_GetCompSettings(0.75, 0.75, 0.75, 0.75, -0.84375 + SillOffSet, -0.84375, -0.84375, -0.84375, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
                    Else
                        If Orient = "Head" Or Orient = "Sill" Then
                            CreatePartGeoBOM_GetCompSettings(0.75, 0.75, 0.75, 0.75, -0.84375 + SillOffSet, -0.84375, -0.84375, -0.84375, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSettings)
                        Else
                            CreatePartGeoBOM_GetCompSettings(0.75, 0.75, 0.75, 0.75, -0.84375 + SillOffSet, -0.84375, -0.84375, -0.84375, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSettings)
                        End If
                    End If


                    oCS.Add(New MultilevelBomInstruction("Sash Species", SashSC))
                    oCS.Add(New MultilevelBomInstruction("Interior Species", ProdName))
                    oCS.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                    oCS.Add(New MultilevelBomInstruction("Color", Finish))

                    CreatePartGeoBOM_CreatePart(BOMDesc, PartNumber, "Wood Part", StoredDesc, 0.0, oCompSettings, oWindow, oAssembly, oSegs, oSeg, oCS)

            End Select

            '*** Exterior Sash
            StoredDesc = "Sash Cover"
            ' The aluminum cover is made for every segment whatever the hinging, and it carries
            ' the exterior colour, finish and colour-code instructions.
            PartNumber = "BU149"

            BOMDesc = BOM_CreatePartDescription(StoredDesc, "", EXTCOL, Orient, True)
            oCS.Add(New MultilevelBomInstruction("Color", EXTCOL))
            oCS.Add(New MultilevelBomInstruction("Finish Type", FinType))
            oCS.Add(New MultilevelBomInstruction("Milenix Color Code", SashEXTCC))
            oCS.Add(New MultilevelBomInstruction("Color Abbreviation", SashEXTCA))
            oCS.Add(New MultilevelBomInstruction("Color_QA", SashEXTQA))

            ' The underlap case uses uniform 1.59375 offsets and a 3.25 rounding group. Otherwise
            ' head/sill and sides split the offsets, and the far ends take -2.203125 or -0.640625.
            If UnderLapColor = True Then
                Dim dRoundGroup As Single = 3.25
                oCS.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", dRoundGroup))
                CreatePartGeoBOM_GetCompSettings(1.59375, 1.59375, 1.59375, 1.59375, -0.625 + SillOffSet, -0.625, -0.625, -0.625, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
            Else
                If Orient = "Head" Or Orient = "Sill" Then
                    CreatePartGeoBOM_GetCompSettings(1.59375, 0.0, 1.59375, 0.0, -0.625 + SillOffSet, -2.203125, -0.625, -2.203125, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSettings)
                Else
                    CreatePartGeoBOM_GetCompSettings(0.0, 1.59375, 0.0, 1.59375, -0.640625 + SillOffSet, -0.625, -0.640625, -0.625, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSettings)
                End If
            End If

            CreatePartGeoBOM_CreatePart(BOMDesc, PartNumber, "Aluminum Extrusion", StoredDesc, 0.0, oCompSettings, oWindow, oAssembly, oSegs, oSeg, oCS)

            '*** Weatherstrip
            StoredDesc = "Sash Weatherstrip"
            PartNumber = "B5826"
            BOMDesc = BOM_CreatePartDescription(StoredDesc, "", "Black", Orient, False)

            ' A fixed 1.25 is removed from the segment length. For example, a 30 segment gives
            ' 28.75, and a side with a -0.25 sill offset gives 28.5.
            DirExtCutLength = oSeg.CompLength - (0.5 + 0.4375 + 0.3125 + 0.0)
            If Orient.Contains("Side") Then DirExtCutLength += SillOffSet
            oCS.Add(New MultilevelBomInstruction("Cut Length", DirExtCutLength))

            ' The weatherstrip is added by lookup with quantity 1 and the cut length from the
            ' instruction list, not by the geometric create routine.
            CreatePartByLookup(oAssembly, "Weatherstrip", PartNumber, PartNumber, BOMDesc, 1, "", StoredDesc, SC, oCS, Nothing)

            ' The sill fillers are added only on the sill segment of a Marvel unit, one wood and
            ' one aluminum.
            If Marvel And Orient = "Sill" Then
                '*** INTERIOR Sash FILLER
                StoredDesc = "Interior Sash Filler"
                ' The wood filler's part number comes from the glazing bead profile of the found
                ' glass.
                PartNumber = BOM_GetPartProfile_GlazingBead(oWindow, oFoundGlass, "Profile", False)
                If PartNumber = "6323" Then PartNumber = "1099" ' Convert Ovolo into Acute
                If PartNumber = "6318" Then PartNumber = "1096" ' Convert Mullion Glazing Bead into Flush Insert
                ' For stop-hinged units the bead profile only sets the width: 1116, 1117 and 1118
                ' map to their widths, any other number gives 0.0, and the part then becomes 1119.
                If StyleHingesOnSash = "S" Then
                    ' Set Part Width
                    Dim GlassBeadPartWidth As Single = 0.0
                    Select Case PartNumber
                        Case "1116" : GlassBeadPartWidth = 0.59375
                        Case "1117" : GlassBeadPartWidth = 0.734375
                        Case "1118" : GlassBeadPartWidth = 1.109375
                    End Select
                    PartNumber = "1119"
                    oCS.Add(New MultilevelBomInstruction("Part Width", GlassBeadPartWidth))
                End If

                BOMDesc = BOM_CreatePartDescription(StoredDesc, INTSPEC, "", Orient, True)
                oCS.Add(New MultilevelBomInstruction("Sash Species", SashSC))
                oCS.Add(New MultilevelBomInstruction("Interior Species", INTSPEC))
                oCS.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oCS.Add(New MultilevelBomInstruction("Color", Finish))

                ' The fifth argument combines the 1.75 and 0.46875 depths with the sill offset.
                ' Only the first of the four leading values is non-zero, and only the sill code is
                ' set.
                CreatePartGeoBOM_GetCompSettings(0.625, 0.0, 0.0, 0.0, -1.75 - 0.46875 + SillOffSet, -1.75 - 0.46875, 0.0, -1.75 - 0.46875, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oCompSettings)
                CreatePartGeoBOM_CreatePart(BOMDesc, PartNumber, "Wood Part", StoredDesc, 0.0, oCompSettings, oWindow, oAssembly, oSegs, oSeg, oCS)

                '*** EXTERIOR Sash FILLER
                StoredDesc = "Exterior Sash Filler"
                ' The exterior filler repeats the wood filler geometry, except that two later
                ' depths use 0.484375 instead of 0.46875.
                PartNumber = "B8819"
                BOMDesc = BOM_CreatePartDescription(StoredDesc, "", EXTCOL, Orient, True)
                oCS.Add(New MultilevelBomInstruction("Color", EXTCOL))
                oCS.Add(New MultilevelBomInstruction("Finish Type", FinType))
                oCS.Add(New MultilevelBomInstruction("Milenix Color Code", SashEXTCC))
                oCS.Add(New MultilevelBomInstruction("Color Abbreviation", SashEXTCA))
                oCS.Add(New MultilevelBomInstruction("Color_QA", SashEXTQA))

                CreatePartGeoBOM_GetCompSettings(0.625, 0.0, 0.0, 0.0, -1.75 - 0.46875 + SillOffSet, -1.75 - 0.484375, 0.0, -1.75 - 0.484375, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oCompSettings)
                CreatePartGeoBOM_CreatePart(BOMDesc, PartNumber, "Aluminum Extrusion", StoredDesc, 0.0, oCompSettings, oWindow, oAssembly, oSegs, oSeg, oCS)
            End If


            ' Glass brackets are cut for every segment of a stop-hinged unit.
            If StyleHingesOnSash = "S" Then
                '*** Bracket
                StoredDesc = "Glass Bracket"
                PartNumber = "B5236"
                BOMDesc = BOM_CreatePartDescription(StoredDesc, "", "", Orient, False)
                ' Head and sill lose 4.4375, and sides lose 3.1875 and then add the sill offset.
                ' For example, a 40 segment gives 35.5625 on head or sill and 36.8125 plus the
                ' offset on a side.
                DirExtCutLength = oSeg.CompLength - 4.4375
                If Orient.Contains("Side") Then DirExtCutLength = oSeg.CompLength - 3.1875 + SillOffSet
                oCS.Add(New MultilevelBomInstruction("Cut Length", DirExtCutLength))
                CreatePartByLookup(oAssembly, "Vinyl Component", PartNumber, PartNumber, BOMDesc, 1, "", StoredDesc, SC, oCS, Nothing)

            End If
        Next
        '*** Hardware
        CreatePartByLookup(oAssembly, "Hardware", "", "5157480", "Sash Cover Alignment Key", 4, "", "Alignment Key", SC, oCS, Nothing)
        ' Like the alignment key above, four corner keys are added once per call after the loop,
        ' no matter how many segments were processed.
        CreatePartByLookup(oAssembly, "Hardware", "", "5175430", "Sash Cover Corner Key", 4, "", "Corner Key", SC, oCS, Nothing)

        ' Sorting runs last, after every segment's parts and the hardware keys have been added to
        ' the assembly.
        oAssembly.Parts.Sort()
    End Sub
#End Region


End Class
