' Builds the sash part list for a double hung window. It picks the glass sub-unit that matches the
' assembly (single, top or bottom sash), turns that glass's segments into component segments, and
' for each segment adds a vinyl rail or stile plus model-specific interlocks, receptors, glazing
' beads, covers, shims and clips. Colors are looked up once before the loop, and one instruction
' list is appended to and passed to every part-creation call. After the loop, when the unit-type
' answers call for it, glazing-related parts are copied into a "Sash Cut Parts" subassembly with
' its own nested subassemblies, and the originals are tagged for removal.
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.PK1.KWindowTree
Imports ZALDETIA.PK2.KPartTree
Imports ZALDETIA.PK200.KPartEditorPlusTree
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "Sash"



    '*************************************************************************************************
    '
    '   Create BOM Parts for Forgent Double Hung Window w/Bottom Rail and Horizontal Check Rail
    '
    Private Sub CreateBOMParts_Forgent_DoubleHungWindow2_Sash(ByVal oWindow As AWindow, _
                                                              ByVal oAssembly As MultilevelBom, _
                                                              ByVal oSegs() As CompSegment)
        ' Unit-level common object. Its first window, Windows(0), is the window every
        ' part-creation call below receives and the one the component-type questions are read
        ' from. oWindow supplies the model, sub-unit type, colors and glass.
        Dim oVsaCom As VSACommon = CType(oWindow.ParentCommon, VSACommon)
        Dim oCompSegs() As CompSegment                                  '  Component Segments
        Dim sngLeftMargin, sngRightMargin, sngTopMargin, sngBottomMargin As Single
        Dim oCompSets As CompSettings
        Dim oGlass As AWindow = Nothing
        ' One list for the whole method. It is only ever appended to here, never cleared or
        ' recreated, and the same instance is handed to every CreatePartGeoBOM_CreatePart and
        ' CreatePartByLookup call below.
        Dim oInstructionList As New MultilevelBomInstructionList
        Dim oSpeciesFinishColor, oCladFinishColor As MilenixSpeciesFinishColorInfo
        Dim strDescription As String
        Dim strMat_Code As String
        Dim strPartID, strPartDescription, strGlazingBeadType, strGlazingBeadColor As String
        Dim strGlazingBeadFinish As String
        Dim sngCutLength, sngQuantity_B As Single
        Dim strProductName As String
        Dim bmpInstructions As Boolean
        Dim strSashProductTreeType As String
        Dim strProductSequenceCode As String
        Dim strDBStrippingType As String
        Dim strReplacementComponentType As String
        Dim strOrientation As String

        ' Only the CreatePartByLookup calls for glass shims and sash clips use this sequence code;
        ' the extrusion and wood parts go through CreatePartGeoBOM_CreatePart without it.
        strProductSequenceCode = CustomString("ReturnProductSequenceCodeSash", CType(oWindow.ParentCommon, VSACommon), oWindow)

        strGlazingBeadType = ""
        strGlazingBeadColor = ""
        ' Read from the first unit window, not from oWindow. If the answer is empty, each
        ' replacement check inside the loop retries with the "Replacement Component Part Type"
        ' question. Once either answer is non-empty it is kept for all remaining segments. A
        ' Nothing answer also compares equal to "" under Visual Basic string comparison, so it
        ' triggers the same retry.
        strReplacementComponentType = GetQuestionCurrentBackEndValue(oVsaCom.Windows(0), "Unit", "Component Part Type")
        strDBStrippingType = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")

        ' Every model branch uses substring tests on this text. "Wood" decides how
        ' strSpecies_Product is built. "Glastra/Wood" is tested before "Glastra" because every
        ' Glastra/Wood model also contains "Glastra" and would otherwise fall into the plain
        ' Glastra branch.
        Dim strModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        ' Compared later with "Top", "Bottom" and "All". It gates the duplicate replacement
        ' glazing bead parts and, with the unit type, whether the Sash Cut Parts subassembly is
        ' built.
        Dim strSubUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type")

        ' for the FC lookups, need to make sure you include these strings for exterior color (because the FC formatter script removes these strings from the description since the color code includes them.
        Dim FC_nochar As String

        '	exterior color for trim and clad
        oSpeciesFinishColor = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior")
        ' Interior and exterior descriptors for the sash are both passed to every color lookup
        ' below; only the format string changes which text comes back.
        oCladFinishColor = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior")

        Dim strFinish_color As String
        Dim strCladFinish As String
        Dim strTrimFinish As String
        Dim strTrimColor As String
        Dim strSpecies_Product_Name As String
        Dim strSpecies_Product As String

        ' strFinish_color colors the vinyl rails and stiles. strSpecies_Product_Name colors the
        ' top-sash interlock. FC_nochar, built next, colors the bottom-sash Glastra interlock.
        strFinish_color = CreateBOMParts_ForgentColor_LookUp(oCladFinishColor, oSpeciesFinishColor, "Film | Base Color | Film")
        strSpecies_Product = ""
        strSpecies_Product_Name = CreateBOMParts_ForgentColor_LookUp(oCladFinishColor, oSpeciesFinishColor, "Film | Base Color | No Film")

        ' Remove drops the last 11 characters when the text ends in "Midnight" (eight letters plus
        ' the three before them) and the last 9 when it ends in "Bronze" (six plus three). For a
        ' 20-character value ending in "Midnight", only the first 9 characters survive. The two
        ' tests run in order, so a result that still ends in "Bronze" is cut again. A matching
        ' value shorter than the cut makes Remove throw ArgumentOutOfRangeException.
        FC_nochar = CreateBOMParts_ForgentColor_LookUp(oCladFinishColor, oSpeciesFinishColor, "Base Color | Film")
        If FC_nochar.EndsWith("Midnight") Then
            FC_nochar = FC_nochar.Remove(FC_nochar.Length - 11, 11)
        End If
        If FC_nochar.EndsWith("Bronze") Then
            FC_nochar = FC_nochar.Remove(FC_nochar.Length - 9, 9)
        End If

        strCladFinish = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior").Finish
        ' Trim finish and color are used only to build strSpecies_Product for models containing
        ' "Wood".
        strTrimFinish = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior").Finish
        strTrimColor = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior").Color

        ' Any model containing "Wood", Glastra/Wood included, gets the interior color and finish
        ' joined by a space; for example, color "White" with finish "Stain" gives "White Stain".
        ' Other models get the "Base Color | Film" lookup. The result colors the glazing beads,
        ' covers and the check rail lift.
        If strModel.Contains("Wood") Then
            strSpecies_Product = strTrimColor & " " & strTrimFinish
        Else
            strSpecies_Product = CreateBOMParts_ForgentColor_LookUp(oCladFinishColor, oSpeciesFinishColor, "Base Color | Film")
        End If

        ' Product name is consulted only after the loop, where "Sash Set" forces the Sash Cut
        ' Parts subassembly.
        strProductName = CustomString("ReturnWindowProductName", Nothing, oWindow)
        strSashProductTreeType = CustomString("ReturnProductTreeName", Nothing, oWindow)
        bmpInstructions = False
        ' Case-sensitive substring test. When true, rails get 1.375 depths instead of 1.37485, and
        ' stiles get 1.375 instead of 1.37903.
        If strSashProductTreeType.Contains("Studio") Then bmpInstructions = True

        '  Get the Glass
        '  ------------------------------------------------------------------------------------------------
        Dim intGlassMemberCount As Integer = 0
        Dim oSub As AWindow = Nothing
        ' Chooses one glass sub-unit by its position in the order FindSubUnits returns them: the
        ' first for "Sash" and "Sash - Top", the second for "Sash - Bottom". Any other assembly
        ' name, or too few glass sub-units, leaves oGlass as Nothing. Because the segment
        ' calculation after the loop dereferences oGlass, callers must pass one of these three
        ' names with enough glass present.
        For Each oSub In CommonConstants.FindSubUnits(oWindow, "Glass")

            ' Counts every glass sub-unit seen, so the bottom sash skips exactly the first one and
            ' stops at the second.
            intGlassMemberCount += 1
            Select Case oAssembly.Name
                Case "Sash"
                    If intGlassMemberCount = 1 Then
                        oGlass = oSub
                        Exit For
                    End If
                Case "Sash - Top"
                    If intGlassMemberCount = 1 Then
                        oGlass = oSub
                        Exit For
                    End If
                Case "Sash - Bottom"
                    If intGlassMemberCount = 2 Then
                        oGlass = oSub
                        Exit For
                    End If
            End Select
        Next

        '  Get the Glass Segments
        '  ------------------------------------------------------------------------------------------------
        oCompSegs = CalcComLengthHelpers.CalcCompLengths(CalcComLengthHelpers.GetCompSegments(oGlass.glass(0).GlassSegments, oGlass.WindowType, oGlass.Facing))

        ' Add instructions for Extrusion Species, Finish, and Color
        ' --------------------------------------------------------------------------------
        AddSpeciesFinishAssemblyInstructions_WindowSash(oGlass, oAssembly)


        sngBottomMargin = oWindow.Height
        sngRightMargin = oWindow.Width



        '  Initialize
        '  ------------------------------------------------------------------------------------------------
        strMat_Code = ""
        strPartID = ""
        strPartDescription = ""
        strDescription = ""
        sngCutLength = 0.0
        strGlazingBeadFinish = ""
        sngQuantity_B = 0.0
        oCompSets = Nothing

        ' The rotated array drives the loop. The same array is also the oCompSegs passed to every
        ' CreatePartGeoBOM_CreatePart call, so each part is built against the segment set it was
        ' iterated from.
        oCompSegs = CSSharedFunctions.RotateCompSegments(oCompSegs)

        ' Each pass builds the parts for one segment. The instruction list is not reset per pass,
        ' so Color, Orientation, Species, Parent Assembly, Cut Length and Quantity entries keep
        ' accumulating across parts and segments.
        For Each oCompSegment As CompSegment In oCompSegs

            ' Orientation is compared by its enum name. Only Head, Sill, LeftSide and RightSide
            ' are handled. Any other name gets an empty orientation code, and the first part
            ' reuses whatever strPartDescription the previous pass left.
            strOrientation = oCompSegment.Orientation.ToString

            sngLeftMargin = 0.0
            sngTopMargin = 0.0
            sngRightMargin = 0.0
            sngBottomMargin = 0.0
            ' Depth letters are re-declared as zero on every pass, so a segment never inherits
            ' depths from the previous one. Within a pass, each part overwrites only some of them
            ' and the rest carry into the next part's call. Horizontal members set D and F;
            ' vertical members set B and H.
            Dim sngDepth_C As Single = 0.0
            Dim sngDepth_D As Single = 0.0
            Dim sngDepth_B As Single = 0.0
            Dim sngDepth_F As Single = 0.0
            Dim sngDepth_G As Single = 0.0
            Dim sngDepth_E As Single = 0.0
            Dim sngDepth_H As Single = 0.0

            Dim sngHole_J As Single = 0.0
            Dim sngThickness As Single = 0.0
            Dim strOrientation_Code As String
            Dim sngThickness_A As Single = sngThickness
            strOrientation_Code = ""
            ' Head and Sill become "Horizontal" and the two sides "Vertical"; this code goes into
            ' every Orientation instruction added in this pass.
            Select Case strOrientation
                Case "Head", "Sill"
                    strOrientation_Code = "Horizontal"
                Case "LeftSide", "RightSide"
                    strOrientation_Code = "Vertical"
            End Select

            ' Reset to the rail/stile material on each pass because every later part in the pass
            ' overwrites strMat_Code.
            strMat_Code = "MW004"

            If oCompSegment.Orientation.ToString = "Head" Or oCompSegment.Orientation.ToString = "Sill" Then

                strPartDescription = "Rail"
                ' Horizontal rail: studio trees use 1.375, others 1.37485. H and B stay 0.
                If bmpInstructions = True Then
                    sngDepth_D = 1.375
                    sngDepth_F = 1.375
                Else
                    sngDepth_D = 1.37485
                    sngDepth_F = 1.37485

                End If

            ElseIf oCompSegment.Orientation.ToString = "LeftSide" Or oCompSegment.Orientation.ToString = "RightSide" Then

                strPartDescription = "Stile"

                ' Vertical stile: studio trees use 1.375, others 1.37903. D and F stay 0.
                If bmpInstructions = True Then
                    sngDepth_B = 1.375
                    sngDepth_H = 1.375

                Else

                    sngDepth_B = 1.37903
                    sngDepth_H = 1.37903

                End If

            End If


            ' Color and Orientation for the rail or stile go onto the shared list just before that
            ' member is created.
            oInstructionList.Add(New MultilevelBomInstruction("Color", strFinish_color))
            oInstructionList.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))

            ' Renames the horizontal member by sash. In a top sash, the Head becomes "Top Rail"
            ' and the Sill "Keeper Rail". In a bottom sash, the Head becomes "Lock Rail" and the
            ' Sill "Bottom Rail". An assembly named just "Sash" contains neither word and keeps
            ' "Rail".
            If oCompSegment.Orientation.ToString = "Head" Or oCompSegment.Orientation.ToString = "Sill" Then
                If oAssembly.Name.Contains("Top") And oCompSegment.Orientation.ToString = "Head" Then
                    strPartDescription = "Top Rail"
                ElseIf oAssembly.Name.Contains("Top") And oCompSegment.Orientation.ToString = "Sill" Then
                    strPartDescription = "Keeper Rail"
                End If
                If oAssembly.Name.Contains("Bottom") And oCompSegment.Orientation.ToString = "Head" Then
                    strPartDescription = "Lock Rail"
                ElseIf oAssembly.Name.Contains("Bottom") And oCompSegment.Orientation.ToString = "Sill" Then
                    strPartDescription = "Bottom Rail"
                End If

            ElseIf oCompSegment.Orientation.ToString = "LeftSide" Or _
            oCompSegment.Orientation.ToString = "RightSide" Then

                ' Stiles in both named sashes end up with the same "Stile" text set above.
                If (oAssembly.Name.Contains("Bottom") Or oAssembly.Name.Contains("Top")) _
                And (oCompSegment.Orientation.ToString = "LeftSide" Or oCompSegment.Orientation.ToString = "RightSide") Then
                    strPartDescription = "Stile"

                End If
            End If

            ' Built after the renaming so the description carries the final member name and the
            ' rail/stile color.
            strDescription = BOM_CreatePartDescription(strPartDescription, "", strFinish_color, "")

            ' Takes four leading values, then the H, D, B and F depths, then two groups of seven
            ' text codes, and oCompSets is passed on to the create call. Every later part repeats
            ' this pair of calls with its own values: 1.056 for interlocks, 1.084 for top and
            ' bottom receptors, 0.524 or 0.291 for covers, 0.79 for the lift, 0.819 for the
            ' interlock receptor, 0.992 for the top bead, and 0.0 elsewhere.
            CreatePartGeoBOM_GetCompSettings(1.811, 1.811, 1.811, 1.811, _
                    sngDepth_H, sngDepth_D, sngDepth_B, sngDepth_F, _
                    "", "", "", "", "", "", "", _
                    "", "", "", "", "", "", "", _
                    oCompSets)

            ' This vinyl rail or stile is the first part created on every pass, before any sash-
            ' or model-specific parts.
            CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Vinyl Extrusion", strPartDescription, 0.0, oCompSets, _
            oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList)

            ' Top sash only. The Else branch below handles "Sash - Bottom" and "Sash".
            If oAssembly.Name = "Sash - Top" Then
                If strModel.Contains("Glastra/Wood") Then
                    If oCompSegment.Orientation.ToString = "Sill" Then

                        ' Interlock goes on the Sill of a Glastra/Wood top sash, colored with
                        ' strSpecies_Product_Name. H and B are still 0 here because a Sill is
                        ' horizontal. "SL" sits in the fourth slot of the second code group.
                        strMat_Code = "MW012"
                        strPartDescription = "Interlock"
                        sngDepth_D = 1.25
                        sngDepth_F = 1.25

                        oInstructionList.Add(New MultilevelBomInstruction("Color", strSpecies_Product_Name))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))

                        strDescription = BOM_CreatePartDescription(strPartDescription, "", strSpecies_Product_Name, oCompSegment.Orientation.ToString)

                        CreatePartGeoBOM_GetCompSettings(1.056, 1.056, 1.056, 1.056, _
                                sngDepth_H, sngDepth_D, sngDepth_B, sngDepth_F, _
                                "", "", "", "", "", "", "", _
                                "", "", "", "SL", "", "", "", _
                                oCompSets)

                        CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Vinyl Extrusion", strPartDescription, 0.0, oCompSets, _
                        oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList)

                    End If
                    ' The receptor is added on all four sides, after the interlock when the side
                    ' is the Sill. Its H and B of -0.6644065 stay in the variables for the next
                    ' part unless that part overwrites or bypasses them.
                    strMat_Code = "MW020"
                    strPartDescription = "Glazing Bead Receptor"
                    sngDepth_H = -0.6644065
                    sngDepth_D = 1.24
                    sngDepth_B = -0.6644065
                    sngDepth_F = 1.24

                    ' Receptors always get the literal color "Gray", independent of the window's
                    ' finish lookups.
                    oInstructionList.Add(New MultilevelBomInstruction("Color", "Gray"))
                    oInstructionList.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))

                    strDescription = BOM_CreatePartDescription(strPartDescription, "", "Gray", oCompSegment.Orientation.ToString)

                    CreatePartGeoBOM_GetCompSettings(1.084, 1.084, 1.084, 1.084, _
                            sngDepth_H, sngDepth_D, sngDepth_B, sngDepth_F, _
                            "", "", "", "SD", "", "", "", _
                            "", "", "", "SD", "", "", "", _
                            oCompSets)
                    CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Vinyl Extrusion", strPartDescription, 0.0, oCompSets, _
                    oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList)

                    If strReplacementComponentType = "" Then
                        strReplacementComponentType = GetQuestionCurrentBackEndValue(oVsaCom.Windows(0), "Unit", "Replacement Component Part Type")
                    End If
                    ' For a glazing bead replacement on the top sub-unit, a second, identical
                    ' create call is made. If it returns True, the last item of oAssembly.Parts is
                    ' taken as that new part, which requires the create call to append at the end.
                    ' That part then receives the glazing bead component instructions plus its own
                    ' Color and Orientation.
                    If strReplacementComponentType = "Glazing Bead" AndAlso strSubUnitType = "Top" Then
                        If CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Vinyl Extrusion", strPartDescription, 0.0, oCompSets, _
                        oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList) Then
                            Dim oGrandChild_Interlock As MultilevelBomPart = _
                            CType(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), MultilevelBomPart)
                            AddComponentPartsInstructions_GlazingBead(oGrandChild_Interlock, oAssembly)
                            oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                            oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))

                        End If
                    End If

                    ' Covers differ by side. Head and both stiles get cover 1448 with H and B
                    ' -0.04297 and D and F 1.774. The Sill gets cover 1124 with D and F 0.447.
                    If oCompSegment.Orientation.ToString = "Head" Or oCompSegment.Orientation.ToString = "LeftSide" Or oCompSegment.Orientation.ToString = "RightSide" Then
                        strMat_Code = "1448"
                        strPartDescription = "Glazing Bead Cover"

                        sngDepth_H = -0.04297
                        sngDepth_D = 1.774
                        sngDepth_B = -0.04297
                        sngDepth_F = 1.774

                        ' Cover color uses strSpecies_Product, and each cover also adds a fixed
                        ' "Pine" species instruction.
                        oInstructionList.Add(New MultilevelBomInstruction("Color", strSpecies_Product))
                        oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))

                        strDescription = BOM_CreatePartDescription(strPartDescription, "", strSpecies_Product, oCompSegment.Orientation.ToString)

                        CreatePartGeoBOM_GetCompSettings(0.524, 0.524, 0.524, 0.524, _
                            sngDepth_H, sngDepth_D, sngDepth_B, sngDepth_F, _
                            "", "", "", "SD", "", "", "", _
                            "", "", "", "SD", "", "", "", _
                            oCompSets)

                        CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Wood Part", strPartDescription, 0.0, oCompSets, _
                        oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList)

                        If strReplacementComponentType = "" Then
                            strReplacementComponentType = GetQuestionCurrentBackEndValue(oVsaCom.Windows(0), "Unit", "Replacement Component Part Type")
                        End If

                        If strReplacementComponentType = "Glazing Bead" AndAlso strSubUnitType = "Top" Then

                            If CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, _
                               "Wood Part", strPartDescription, 0.0, oCompSets, oVsaCom.Windows.Item(0), _
                               oAssembly, oCompSegs, oCompSegment, oInstructionList) Then
                                Dim oGrandChild_Interlock As MultilevelBomPart = CType(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), MultilevelBomPart)
                                AddComponentPartsInstructions_GlazingBead(oGrandChild_Interlock, oAssembly)
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Color", strSpecies_Product))
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))
                            End If
                        End If



                    ElseIf oCompSegment.Orientation.ToString = "Sill" Then
                        strMat_Code = "1124"
                        strPartDescription = "Glazing Bead Cover"

                        sngDepth_D = 0.447
                        sngDepth_F = 0.447

                        oInstructionList.Add(New MultilevelBomInstruction("Color", strSpecies_Product))
                        oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))

                        strDescription = BOM_CreatePartDescription(strPartDescription, "", strSpecies_Product, oCompSegment.Orientation.ToString)

                        ' H and B are passed as Nothing here instead of the variables, which at
                        ' this point still hold the receptor's -0.6644065.
                        CreatePartGeoBOM_GetCompSettings(0.291, 0.291, 0.291, 0.291, _
                            Nothing, sngDepth_D, Nothing, sngDepth_F, _
                            "", "", "", "", "", "", "", _
                            "", "", "", "SD", "", "", "", _
                            oCompSets)

                        CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Wood Part", strPartDescription, 0.0, oCompSets, _
                        oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList)

                        If strReplacementComponentType = "" Then
                            strReplacementComponentType = GetQuestionCurrentBackEndValue(oVsaCom.Windows(0), "Unit", "Replacement Component Part Type")
                        End If

                        If strReplacementComponentType = "Glazing Bead" AndAlso strSubUnitType = "Top" Then


                            If CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, _
                            "Wood Part", strPartDescription, 0.0, oCompSets, oVsaCom.Windows.Item(0), _
                            oAssembly, oCompSegs, oCompSegment, oInstructionList) Then
                                Dim oGrandChild_Interlock As MultilevelBomPart = CType(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), MultilevelBomPart)
                                AddComponentPartsInstructions_GlazingBead(oGrandChild_Interlock, oAssembly)
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Color", strSpecies_Product))
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))
                            End If

                        End If

                    End If

                ElseIf strModel.Contains("Glastra") Then
                    ' Plain Glastra top sash. The Sill interlock uses D and F of 1.24985 when the
                    ' interior color text contains "Midnight" or "Bronze", otherwise 1.25.
                    If oCompSegment.Orientation.ToString = "Sill" Then
                        strMat_Code = "MW012"
                        strPartDescription = "Interlock"
                        If oSpeciesFinishColor.Color.Contains("Midnight") Or oSpeciesFinishColor.Color.Contains("Bronze") Then
                            sngDepth_D = 1.24985
                            sngDepth_F = 1.24985
                        Else
                            sngDepth_D = 1.25
                            sngDepth_F = 1.25

                        End If

                        ' The interlock color and description use strSpecies_Product_Name, the
                        ' "Film | Base Color | No Film" lookup.
                        oInstructionList.Add(New MultilevelBomInstruction("Color", strSpecies_Product_Name))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))

                        strDescription = BOM_CreatePartDescription(strPartDescription, "", strSpecies_Product_Name, oCompSegment.Orientation.ToString)

                        CreatePartGeoBOM_GetCompSettings(1.056, 1.056, 1.056, 1.056, _
                                sngDepth_H, sngDepth_D, sngDepth_B, sngDepth_F, _
                                "", "", "", "", "", "", "", _
                                "", "", "", "SL", "", "", "", _
                                oCompSets)

                        CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Vinyl Extrusion", strPartDescription, 0.0, oCompSets, _
                        oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList)
                    End If

                    strMat_Code = "MW040"
                    strPartDescription = "Glazing Bead"

                    ' Both branches assign H and B 0.1508 and D and F 0.14035, so every interior
                    ' color gets the same bead depths.
                    If oSpeciesFinishColor.Color.Contains("Midnight") _
                         Or oSpeciesFinishColor.Color.Contains("Bronze") Then
                        sngDepth_H = 0.1508
                        sngDepth_D = 0.14035
                        sngDepth_B = 0.1508
                        sngDepth_F = 0.14035

                    Else
                        sngDepth_H = 0.1508
                        sngDepth_D = 0.14035
                        sngDepth_B = 0.1508
                        sngDepth_F = 0.14035

                    End If

                    ' Color and orientation for the glazing bead, which is added on every side of
                    ' a plain Glastra top sash.
                    oInstructionList.Add(New MultilevelBomInstruction("Color", strSpecies_Product))
                    oInstructionList.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))

                    strDescription = BOM_CreatePartDescription(strPartDescription, "", strSpecies_Product, oCompSegment.Orientation.ToString)

                    CreatePartGeoBOM_GetCompSettings(0.992, 0.992, 0.992, 0.992, _
                            sngDepth_H, sngDepth_D, sngDepth_B, sngDepth_F, _
                            "", "", "", "", "", "", "", _
                            "", "", "", "", "", "", "", _
                            oCompSets)

                    CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Vinyl Extrusion", strPartDescription, 0.0, oCompSets, _
                    oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList)

                    If strReplacementComponentType = "" Then
                        strReplacementComponentType = GetQuestionCurrentBackEndValue(oVsaCom.Windows(0), "Unit", "Replacement Component Part Type")
                    End If
                    If strReplacementComponentType = "Glazing Bead" AndAlso strSubUnitType = "Top" Then
                        If CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Vinyl Extrusion", strPartDescription, 0.0, oCompSets, _
                        oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList) Then
                            Dim oGrandChild_Interlock As MultilevelBomPart = CType(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), MultilevelBomPart)
                            AddComponentPartsInstructions_GlazingBead(oGrandChild_Interlock, oAssembly)
                            oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Color", strSpecies_Product))
                            oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))
                        End If
                    End If
                End If

                ' Glass shims for the top sash are added once per segment regardless of model: cut
                ' length 4 and quantity 8, with 1100000241 passed alongside material BDHMW. A
                ' four-segment sash therefore makes four shim lookups of 8 each.
                strPartDescription = "Glass Shim"
                strMat_Code = "BDHMW"
                strDescription = BOM_CreatePartDescription(strPartDescription, "", "", "")
                sngCutLength = 4
                sngQuantity_B = 8
                oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                ' Numbers go into the instruction list as text, so CStr(4) becomes "4" and CStr(8)
                ' becomes "8".
                oInstructionList.Add(New MultilevelBomInstruction("Cut Length", CStr(sngCutLength)))
                oInstructionList.Add(New MultilevelBomInstruction("Quantity", CStr(sngQuantity_B)))
                CreatePartByLookup(oAssembly, "Vinyl Component", strMat_Code, "1100000241", strDescription, sngQuantity_B, "", strPartDescription, _
                                   strProductSequenceCode, oInstructionList)


            Else
                ' Bottom sash. An assembly named "Sash" is handled by the ElseIf further down; any
                ' other name adds nothing beyond the rail or stile.
                If oAssembly.Name = "Sash - Bottom" Then
                    If strModel.Contains("Glastra/Wood") Then
                        ' On the Head of a Glastra/Wood bottom sash, the wood CheckRail Lift is
                        ' added first, then the vinyl Interlock Receptor. H and B are 0 for a
                        ' horizontal member, and the lift passes Nothing for them anyway.
                        If oCompSegment.Orientation.ToString = "Head" Then

                            strMat_Code = "1449"
                            strPartDescription = "CheckRail Lift"
                            sngDepth_D = 1.25
                            sngDepth_F = 1.25

                            oInstructionList.Add(New MultilevelBomInstruction("Color", strSpecies_Product))
                            oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))

                            strDescription = BOM_CreatePartDescription(strPartDescription, "", strSpecies_Product, oCompSegment.Orientation.ToString)

                            CreatePartGeoBOM_GetCompSettings(0.79, 0.79, 0.79, 0.79, _
                                Nothing, sngDepth_D, Nothing, sngDepth_F, _
                                "", "", "", "HD", "", "", "", _
                                "", "", "", "", "", "", "", _
                                oCompSets)

                            CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Wood Part", strPartDescription, 0.0, oCompSets, _
                            oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList)

                            strMat_Code = "MW030"
                            strPartDescription = "Interlock Receptor"
                            sngDepth_D = 1.25
                            sngDepth_F = 1.25

                            ' Interlock receptor color is the literal "Sahara", not taken from the
                            ' finish lookups.
                            oInstructionList.Add(New MultilevelBomInstruction("Color", "Sahara"))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))

                            strDescription = BOM_CreatePartDescription(strPartDescription, "", "Sahara", oCompSegment.Orientation.ToString)

                            CreatePartGeoBOM_GetCompSettings(0.819, 0.819, 0.819, 0.819, _
                                    sngDepth_H, sngDepth_D, sngDepth_B, sngDepth_F, _
                                    "", "", "", "HD", "", "", "", _
                                    "", "", "", "", "", "", "", _
                                    oCompSets)

                            CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Vinyl Extrusion", strPartDescription, 0.0, oCompSets, _
                            oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList)

                        End If
                        ' Same receptor values as the top sash, added on all four sides.
                        strMat_Code = "MW020"
                        strPartDescription = "Glazing Bead Receptor"
                        sngDepth_H = -0.6644065
                        sngDepth_D = 1.24
                        sngDepth_B = -0.6644065
                        sngDepth_F = 1.24

                        oInstructionList.Add(New MultilevelBomInstruction("Color", "Gray"))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))

                        strDescription = BOM_CreatePartDescription(strPartDescription, "", "Gray", oCompSegment.Orientation.ToString)

                        CreatePartGeoBOM_GetCompSettings(1.084, 1.084, 1.084, 1.084, _
                                sngDepth_H, sngDepth_D, sngDepth_B, sngDepth_F, _
                                "", "", "", "SD", "", "", "", _
                                "", "", "", "SD", "", "", "", _
                                oCompSets)
                        CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Vinyl Extrusion", strPartDescription, 0.0, oCompSets, _
                        oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList)

                        If strReplacementComponentType = "" Then
                            strReplacementComponentType = GetQuestionCurrentBackEndValue(oVsaCom.Windows(0), "Unit", "Replacement Component Part Type")
                        End If
                        ' Same duplicate-and-tag step as in the top sash, but it runs only when
                        ' the sub-unit type is "Bottom".
                        If strReplacementComponentType = "Glazing Bead" AndAlso strSubUnitType = "Bottom" Then
                            If CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Vinyl Extrusion", strPartDescription, 0.0, oCompSets, _
                            oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList) Then
                                Dim oGrandChild_Interlock As MultilevelBomPart = CType(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), MultilevelBomPart)
                                AddComponentPartsInstructions_GlazingBead(oGrandChild_Interlock, oAssembly)
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))
                            End If
                        End If

                        ' Unlike the top sash, the bottom sash uses cover 1448 on all four sides,
                        ' with H and B -0.2889 and D and F 1.774.
                        strMat_Code = "1448"
                        strPartDescription = "Glazing Bead Cover"

                        sngDepth_H = -0.2889
                        sngDepth_D = 1.774
                        sngDepth_B = -0.2889
                        sngDepth_F = 1.774

                        oInstructionList.Add(New MultilevelBomInstruction("Color", strSpecies_Product))
                        oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))

                        strDescription = BOM_CreatePartDescription(strPartDescription, "", strSpecies_Product, oCompSegment.Orientation.ToString)

                        CreatePartGeoBOM_GetCompSettings(0.524, 0.524, 0.524, 0.524, _
                            sngDepth_H, sngDepth_D, sngDepth_B, sngDepth_F, _
                            "", "", "", "SD", "", "", "", _
                            "", "", "", "SD", "", "", "", _
                            oCompSets)

                        CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Wood Part", strPartDescription, 0.0, oCompSets, _
                        oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList)

                        If strReplacementComponentType = "" Then
                            strReplacementComponentType = GetQuestionCurrentBackEndValue(oVsaCom.Windows(0), "Unit", "Replacement Component Part Type")
                        End If
                        If strReplacementComponentType = "Glazing Bead" AndAlso strSubUnitType = "Bottom" Then
                            If CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, _
                               "Wood Part", strPartDescription, 0.0, oCompSets, oVsaCom.Windows.Item(0), _
                               oAssembly, oCompSegs, oCompSegment, oInstructionList) Then
                                Dim oGrandChild_Interlock As MultilevelBomPart = CType(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), MultilevelBomPart)
                                AddComponentPartsInstructions_GlazingBead(oGrandChild_Interlock, oAssembly)
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Color", strSpecies_Product))
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))
                            End If
                        End If

                    ElseIf strModel.Contains("Glastra") Then

                        ' Plain Glastra bottom sash: the interlock goes on the Head. The top
                        ' sash's interlock goes on the Sill and carries "SL" in the second code
                        ' group, while this one carries "HD" in the first.
                        If oCompSegment.Orientation.ToString = "Head" Then
                            strMat_Code = "MW012"
                            strPartDescription = "Interlock"
                            If oSpeciesFinishColor.Color.Contains("Midnight") Or oSpeciesFinishColor.Color.Contains("Bronze") Then
                                sngDepth_D = 1.24985
                                sngDepth_F = 1.24985
                            Else
                                sngDepth_D = 1.25
                                sngDepth_F = 1.25
                            End If

                            ' FC_nochar is the "Base Color | Film" lookup with any trailing
                            ' Midnight or Bronze text cut off as computed before the loop.
                            oInstructionList.Add(New MultilevelBomInstruction("Color", FC_nochar))
                            oInstructionList.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))

                            strDescription = BOM_CreatePartDescription(strPartDescription, "", FC_nochar, oCompSegment.Orientation.ToString)

                            CreatePartGeoBOM_GetCompSettings(1.056, 1.056, 1.056, 1.056, _
                                    sngDepth_H, sngDepth_D, sngDepth_B, sngDepth_F, _
                                    "", "", "", "HD", "", "", "", _
                                    "", "", "", "", "", "", "", _
                                    oCompSets)

                            CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Vinyl Extrusion", strPartDescription, 0.0, oCompSets, _
                            oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList)
                        End If


                        strMat_Code = "MW040"
                        strPartDescription = "Glazing Bead"

                        ' Both finish branches assign identical depths, so the "Film" test does
                        ' not change this bead. Its leading values below are all 0.0.
                        If oSpeciesFinishColor.Finish.Contains("Film") Then
                            sngDepth_H = 0.1508
                            sngDepth_D = 0.14035
                            sngDepth_B = 0.1508
                            sngDepth_F = 0.14035

                        Else
                            sngDepth_H = 0.1508
                            sngDepth_D = 0.14035
                            sngDepth_B = 0.1508
                            sngDepth_F = 0.14035
                        End If

                        oInstructionList.Add(New MultilevelBomInstruction("Color", strSpecies_Product))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))

                        strDescription = BOM_CreatePartDescription(strPartDescription, "", strSpecies_Product, oCompSegment.Orientation.ToString)

                        CreatePartGeoBOM_GetCompSettings(0.0, 0.0, 0.0, 0.0, _
                                sngDepth_H, sngDepth_D, sngDepth_B, sngDepth_F, _
                                "", "", "", "", "", "", "", _
                                "", "", "", "", "", "", "", _
                                oCompSets)


                        CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Vinyl Extrusion", strPartDescription, 0.0, oCompSets, _
                        oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList)

                        If strReplacementComponentType = "" Then
                            strReplacementComponentType = GetQuestionCurrentBackEndValue(oVsaCom.Windows(0), "Unit", "Replacement Component Part Type")
                        End If
                        If strReplacementComponentType = "Glazing Bead" AndAlso strSubUnitType = "Bottom" Then
                            If CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Vinyl Extrusion", strPartDescription, 0.0, oCompSets, _
                            oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList) Then
                                Dim oGrandChild_Interlock As MultilevelBomPart = CType(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), MultilevelBomPart)
                                AddComponentPartsInstructions_GlazingBead(oGrandChild_Interlock, oAssembly)
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Color", strSpecies_Product))
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))
                            End If
                        End If
                    End If

                    ' Bottom sash shims match the top: cut length 4 and quantity 8 per segment.
                    strPartDescription = "Glass Shim"
                    strMat_Code = "BDHMW"
                    strDescription = BOM_CreatePartDescription(strPartDescription, "", "", "")
                    sngCutLength = 4
                    sngQuantity_B = 8
                    oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                    oInstructionList.Add(New MultilevelBomInstruction("Cut Length", CStr(sngCutLength)))
                    oInstructionList.Add(New MultilevelBomInstruction("Quantity", CStr(sngQuantity_B)))

                    CreatePartByLookup(oAssembly, "Vinyl Component", strMat_Code, "1100000241", strDescription, sngQuantity_B, "", strPartDescription, _
                                       strProductSequenceCode, oInstructionList)
                ElseIf oAssembly.Name = "Sash" Then

                    ' A single "Sash" assembly uses 2 shims per segment instead of 8.
                    strPartDescription = "Glass Shim"
                    strMat_Code = "BDHMW"
                    strDescription = BOM_CreatePartDescription(strPartDescription, "", "", "")
                    sngCutLength = 4
                    sngQuantity_B = 2
                    oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                    oInstructionList.Add(New MultilevelBomInstruction("Cut Length", CStr(sngCutLength)))
                    oInstructionList.Add(New MultilevelBomInstruction("Quantity", CStr(sngQuantity_B)))

                    CreatePartByLookup(oAssembly, "Vinyl Component", strMat_Code, "1100000241", strDescription, sngQuantity_B, "", strPartDescription, _
                                       strProductSequenceCode, oInstructionList)

                    strPartDescription = "Sash Clip"
                    strMat_Code = "MW032"
                    ' strGlazingBeadColor is set to empty before the loop and never reassigned, so
                    ' the clip description carries no color text.
                    strDescription = BOM_CreatePartDescription(strPartDescription, "", strGlazingBeadColor, oCompSegment.Orientation.ToString)
                    sngCutLength = 2

                    ' One clip is added for a Head or Sill and two for each stile, so a four-sided
                    ' sash requests 1+1+2+2 = 6 clips. For any other orientation, the quantity
                    ' stays at the 2 just used for the shim.
                    If oCompSegment.Orientation.ToString = "Sill" Or oCompSegment.Orientation.ToString = "Head" Then
                        sngQuantity_B = 1
                    ElseIf oCompSegment.Orientation.ToString = "LeftSide" Or oCompSegment.Orientation.ToString = "RightSide" Then
                        sngQuantity_B = 2
                    End If

                    oInstructionList.Add(New MultilevelBomInstruction("Color", ""))
                    ' Clips are tagged with Parent Assembly "Frame", whereas the shims just before
                    ' are tagged "Sash".
                    oInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                    oInstructionList.Add(New MultilevelBomInstruction("Cut Length", CStr(sngCutLength)))
                    oInstructionList.Add(New MultilevelBomInstruction("Quantity", CStr(sngQuantity_B)))

                    ' The material code fills both code positions, whereas the shims pass
                    ' 1100000241 as the second.
                    CreatePartByLookup(oAssembly, "Vinyl Extrusion", strMat_Code, strMat_Code, strDescription, sngQuantity_B, "", strPartDescription, _
                                       strProductSequenceCode, oInstructionList)

                    ' Single-sash Glastra/Wood receptor: leading values 0.0, H and B -0.640625,
                    ' and D and F 0.15625.
                    If strModel.Contains("Glastra/Wood") Then
                        strMat_Code = "MW020"
                        strPartDescription = "Glazing Bead Receptor"
                        sngDepth_H = -0.640625
                        sngDepth_D = 0.15625
                        sngDepth_B = -0.640625
                        sngDepth_F = 0.15625

                        oInstructionList.Add(New MultilevelBomInstruction("Color", "Gray"))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))

                        strDescription = BOM_CreatePartDescription(strPartDescription, "", "Gray", oCompSegment.Orientation.ToString)

                        CreatePartGeoBOM_GetCompSettings(0.0, 0.0, 0.0, 0.0, _
                                sngDepth_H, sngDepth_D, sngDepth_B, sngDepth_F, _
                                "", "", "", "", "", "", "", _
                                "", "", "", "", "", "", "", _
                                oCompSets)

                        CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Vinyl Extrusion", strPartDescription, 0.0, oCompSets, _
                        oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList)

                        If strReplacementComponentType = "" Then
                            strReplacementComponentType = GetQuestionCurrentBackEndValue(oVsaCom.Windows(0), "Unit", "Replacement Component Part Type")
                        End If

                        ' There is no sub-unit test here: for a single sash, any glazing bead
                        ' replacement request duplicates and tags both the receptor and the cover.
                        If strReplacementComponentType = "Glazing Bead" Then
                            If CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Vinyl Extrusion", strPartDescription, 0.0, oCompSets, _
                            oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList) Then
                                Dim oGrandChild_Interlock As MultilevelBomPart = CType(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), MultilevelBomPart)
                                AddComponentPartsInstructions_GlazingBead(oGrandChild_Interlock, oAssembly)
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))
                            End If
                        End If

                        ' Single-sash cover 1448 on all four sides, with H and B -0.234375 and D
                        ' and F 1.265625.
                        strMat_Code = "1448"
                        strPartDescription = "Glazing Bead Cover"

                        sngDepth_H = -0.234375
                        sngDepth_D = 1.265625
                        sngDepth_B = -0.234375
                        sngDepth_F = 1.265625

                        oInstructionList.Add(New MultilevelBomInstruction("Color", strSpecies_Product))
                        oInstructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))

                        strDescription = BOM_CreatePartDescription(strPartDescription, "", strSpecies_Product, oCompSegment.Orientation.ToString)

                        CreatePartGeoBOM_GetCompSettings(0.0, 0.0, 0.0, 0.0, _
                            sngDepth_H, sngDepth_D, sngDepth_B, sngDepth_F, _
                            "", "", "", "SD", "", "", "", _
                            "", "", "", "SD", "", "", "", _
                            oCompSets)

                        CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Wood Part", strPartDescription, 0.0, oCompSets, _
                        oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList)

                        If strReplacementComponentType = "" Then
                            strReplacementComponentType = GetQuestionCurrentBackEndValue(oVsaCom.Windows(0), "Unit", "Replacement Component Part Type")
                        End If

                        If strReplacementComponentType = "Glazing Bead" Then
                            If CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Wood Part", strPartDescription, 0.0, oCompSets, _
                            oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList) Then
                                Dim oGrandChild_Interlock As MultilevelBomPart = CType(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), MultilevelBomPart)
                                AddComponentPartsInstructions_GlazingBead(oGrandChild_Interlock, oAssembly)
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Color", strSpecies_Product))
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))
                            End If
                        End If

                    ElseIf strModel.Contains("Glastra") Then
                        ' Single-sash plain Glastra bead: all four depths 0.15625 and leading
                        ' values 0.0, on every side.
                        strMat_Code = "MW040"
                        strPartDescription = "Glazing Bead"
                        sngDepth_H = 0.15625
                        sngDepth_D = 0.15625
                        sngDepth_B = 0.15625
                        sngDepth_F = 0.15625

                        oInstructionList.Add(New MultilevelBomInstruction("Color", strSpecies_Product))
                        oInstructionList.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))

                        strDescription = BOM_CreatePartDescription(strPartDescription, "", strSpecies_Product, oCompSegment.Orientation.ToString)

                        CreatePartGeoBOM_GetCompSettings(0.0, 0.0, 0.0, 0.0, _
                            sngDepth_H, sngDepth_D, sngDepth_B, sngDepth_F, _
                            "", "", "", "", "", "", "", _
                            "", "", "", "", "", "", "", _
                            oCompSets)

                        CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Vinyl Extrusion", strPartDescription, 0.0, oCompSets, _
                        oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList)

                        If strReplacementComponentType = "" Then
                            strReplacementComponentType = GetQuestionCurrentBackEndValue(oVsaCom.Windows(0), "Unit", "Replacement Component Part Type")
                        End If

                        If strReplacementComponentType = "Glazing Bead" Then
                            If CreatePartGeoBOM_CreatePart(strDescription, strMat_Code, "Vinyl Extrusion", strPartDescription, 0.0, oCompSets, _
                            oVsaCom.Windows.Item(0), oAssembly, oCompSegs, oCompSegment, oInstructionList) Then
                                Dim oGrandChild_Interlock As MultilevelBomPart = CType(oAssembly.Parts.Item(oAssembly.Parts.Count - 1), MultilevelBomPart)
                                AddComponentPartsInstructions_GlazingBead(oGrandChild_Interlock, oAssembly)
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Color", strSpecies_Product))
                                oGrandChild_Interlock.Instructions.Add(New MultilevelBomInstruction("Orientation", strOrientation_Code))
                            End If
                        End If
                    End If
                End If
            End If


        Next

        ' After the loop, the unit type decides whether glazing-related parts move into a Sash Cut
        ' Parts subassembly.
        Dim strInclude As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type")
        Dim bnlCheckRail_Top As Boolean = False
        Dim bnlCheckRail_Bottom As Boolean = False

        ' Both flags need an exact "Sash Only". With sub-unit "All", neither flag is set; that
        ' case is tested directly in the condition below.
        If strInclude = "Sash Only" AndAlso strSubUnitType = "Top" Then
            bnlCheckRail_Top = True
        ElseIf strInclude = "Sash Only" AndAlso strSubUnitType = "Bottom" Then
            bnlCheckRail_Bottom = True

        End If

        ' A single instruction instance is added to every part copied out of a parent list below;
        ' its value text is passed through unchanged.
        Dim omlInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")

        ' Create SashCut Parts BOM that will go one subassembly away from the front-end subassembly to which the glass is mounted
        ' by copying the glass related parts from the unit-level parts list
        ' ------------------------------------------------------------------------------------------------------------------------
        If (strInclude = "Complete Unit") Or (bnlCheckRail_Top AndAlso (oAssembly.Name = "Sash - Top")) _
        Or (bnlCheckRail_Bottom AndAlso (oAssembly.Name = "Sash - Bottom")) Or (strInclude = "Sash Only" AndAlso strSubUnitType = "All") _
        Or (strProductName.Contains("Sash Set")) Then

            ' Reached for a complete unit; for a sash-only order whose sub-unit matches this
            ' assembly (Top with "Sash - Top", Bottom with "Sash - Bottom") or is "All"; or when
            ' the product name contains "Sash Set". For example, Sash Only with Top on the "Sash -
            ' Bottom" assembly builds nothing here.
            Dim oSashCutParts_Bom As New MultilevelBom("Sash Cut Parts", 1.0)
            Dim oGlazingBeadBOM As New MultilevelBom("Glazing Bead", 1.0)
            ' Named "Rebar". It is filled only from rebar parts already copied into the cut parts
            ' list.
            Dim oOtherGlazingBead_BOM As New MultilevelBom("Rebar", 1.0)
            Dim oParts As MultilevelBomPart

            ' GLAZING BEADS, GLASS SHIMS, WEATHERSTRIP, AND INTERLOCK PARTS
            ' ---------------------------------------------------------------------------------------------------
            For Each oPart As MultilevelBomPart In oAssembly.Parts

                ' Case-sensitive substring tests on each part's description. "Bead" alone matches
                ' any description containing Glazing Bead, Glazing Bead Cover or Glazing Bead
                ' Receptor, and "Clip" matches the sash clips.
                If oPart.Description.Contains("CheckRail") _
                Or oPart.Description.Contains("Glass Shim") _
                Or oPart.Description.Contains("Bead") _
                Or oPart.Description.Contains("WeatherStrip") _
                Or oPart.Description.Contains("Rebar") _
                Or oPart.Description.Contains("Interlock") _
                Or oPart.Description.Contains("Clip") Then
                    ' The new part is replaced by what CopyBOMParts returns. The copy goes into
                    ' Sash Cut Parts, and the original in oAssembly is tagged with the shared
                    ' RemoveAssembly instruction, so the part is listed in both places with one
                    ' copy marked.
                    oParts = New MultilevelBomPart

                    oParts = CopyBOMParts(oParts, oPart)
                    oSashCutParts_Bom.Parts.Add(oParts)
                    oPart.Instructions.Add(omlInstruction)

                    ' Interlocks (MW012) and interlock receptors (MW030) get
                    ' BOM_AddAssemblyForPart on the copy only.
                    If oParts.ID = "MW012" Or oParts.ID = "MW030" Then
                        oParts.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                    End If
                End If
            Next


            ' The subassembly is attached only when at least one part matched. "Is Subunit
            ' Included" is copied only when oAssembly already has that instruction; the IsNot
            ' Nothing test depends on the indexer returning Nothing for a missing key.
            If oSashCutParts_Bom.Parts.Count > 0 Then
                '  add Sash Cut Parts subassembly to the Sash assembly parts list
                oAssembly.Add(oSashCutParts_Bom)
                '   Need a check before adding this assembly for instruction, which would only be there if the assembly was populated for a RFQ not a working sash (no cladding)
                If oAssembly.Instructions("Is Subunit Included") IsNot Nothing Then

                    AddNewAssembyInstruction(oSashCutParts_Bom, "Is Subunit Included", oAssembly.Instructions("Is Subunit Included").Value)

                End If
            End If

            '-----------------------------------------------------------------------------------------------------------------------------

            '   SEARCH THROUGH THE SASH CUT PARTS SUBASSEMBLY FOR AN THEN COPY THE REBAR ASSEMBLY TO THE SASH ASSEMBLY PARTS LIST
            '   ------------------------------------------------------------------------------------------------------------------
            For Each oPart As MultilevelBomPart In oAssembly.Parts
                ' Nested loop: for every Rebar part in oAssembly, all Rebar parts in the cut list
                ' are copied again. Two rebar parts in the assembly with two in the cut list give
                ' four copies in the Rebar subassembly, and each cut-list rebar is tagged once per
                ' outer match.
                If oPart.Description.Contains("Rebar") Then
                    For Each oPart2 As MultilevelBomPart In oSashCutParts_Bom.Parts
                        If oPart2.Description.Contains("Rebar") Then
                            Dim oPart3 As New MultilevelBomPart
                            oPart3 = CopyBOMParts(oPart3, oPart2)
                            oOtherGlazingBead_BOM.Parts.Add(oPart3)
                            oPart2.Instructions.Add(omlInstruction)
                        End If
                    Next
                End If
            Next

            '   AND NOW ADD THE REBAR SUBASSEMBLY TO THE SASH CUT PARTS ASSEMBLY
            '   -----------------------------------------------------------------
            If oOtherGlazingBead_BOM.Parts.Count > 0 Then
                ' The Rebar subassembly is attached under Sash Cut Parts, not under oAssembly,
                ' only if it has parts, and it receives no "Is Subunit Included" instruction.
                oSashCutParts_Bom.Add(oOtherGlazingBead_BOM)
            End If
            '   AND NOW DEAL WITH THE GLAZING BEADS INSIDE THE SASH CUT PARTS ASSEMBLY
            '   ---------------------------------------------------------------------------------------------------------------------
            Dim oFrenchBar_BOM As New MultilevelBom("Glazing Bead", 1.0)

            ' Second pass over the cut parts. Covers (by description) and MW040 beads (by ID) get
            ' a flagged copy in the "Glazing Bead" subassembly, and the cut-list entry is tagged
            ' for removal.
            For Each oPart2 As MultilevelBomPart In oSashCutParts_Bom.Parts

                ''   IF GLAZING BEAD COVER, ADD INSTRUCTION AND INSERT INTO THE FRENCH BAR LIST OF PARTS
                ''   ----------------------------------------------------------------------------------
                If oPart2.Description.Contains("Glazing Bead Cover") Or oPart2.ID = "MW040" Then
                    Dim oPart3 As New MultilevelBomPart
                    oPart3 = CopyBOMParts(oPart3, oPart2)
                    oFrenchBar_BOM.Parts.Add(oPart3)
                    oPart2.Instructions.Add(omlInstruction)
                    oPart3.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))

                End If
            Next

            ' This time the flag is looked up on the cut-parts assembly rather than on oAssembly,
            ' so it propagates one level at a time.
            If oFrenchBar_BOM.Parts.Count > 0 Then
                oSashCutParts_Bom.Add(oFrenchBar_BOM)
                '   Need a check before adding this assembly for instruction, which would only be there if the assembly was populated for a RFQ not a working sash (no cladding)
                If oSashCutParts_Bom.Instructions("Is Subunit Included") IsNot Nothing Then
                    AddNewAssembyInstruction(oFrenchBar_BOM, "Is Subunit Included", oSashCutParts_Bom.Instructions("Is Subunit Included").Value)

                End If
            End If


            ' GLAZING BEAD RECEPTOR
            ' ---------------------------------------------------------------------------------------------------
            Dim oFrenchBarReceptor_BOM As New MultilevelBom("Glazing Bead Receptor", 1.0)

            ' Third pass: parts whose description contains "Glazing Bead Receptor" get a flagged
            ' copy in their own subassembly, and the cut-list entry is tagged.
            For Each oPart2 As MultilevelBomPart In oSashCutParts_Bom.Parts
                If oPart2.Description.Contains("Glazing Bead Receptor") Then
                    Dim oPart3 As New MultilevelBomPart
                    oPart3 = CopyBOMParts(oPart3, oPart2)
                    oFrenchBarReceptor_BOM.Parts.Add(oPart3)
                    oPart2.Instructions.Add(omlInstruction)
                    oPart3.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                End If
            Next

            ' Same attach-if-non-empty and flag-copy step as the Glazing Bead subassembly, again
            ' reading the flag from Sash Cut Parts.
            If oFrenchBarReceptor_BOM.Parts.Count > 0 Then
                oSashCutParts_Bom.Add(oFrenchBarReceptor_BOM)
                '   Need a check before adding this assembly for instruction, which would only be there if the assembly was populated for a RFQ not a working sash (no cladding)
                If oSashCutParts_Bom.Instructions("Is Subunit Included") IsNot Nothing Then

                    AddNewAssembyInstruction(oFrenchBarReceptor_BOM, "Is Subunit Included", oSashCutParts_Bom.Instructions("Is Subunit Included").Value)

                End If
            End If

        End If


    End Sub


#End Region 'Sash

End Class
