' Builds the sash bill of materials for one double-hung window sash. It picks the glass subunit
' that matches the assembly name and derives its component segments. For each segment it adds an
' MW004 vinyl profile and then, depending on the assembly name and model type, interlocks, glazing
' beads, receptors, covers, glass shims and sash clips. Color codes are resolved once up front,
' while groove offsets and part codes are set per segment and passed to the shared part-creation
' helpers together with one growing instruction list. After all segments, the unit type decides
' whether matching parts are copied into a "Sash Cut Parts" sub-assembly with rebar, bead,
' receptor and clip children, while the originals are tagged with a RemoveAssembly instruction.
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.WindowClassLibrary
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.SharedLibrary


Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Fills oAssembly with the parts for one sash of oWindow. oAssembly.Name must be "Sash", "Sash
    ''' - Top" or "Sash - Bottom" for a glass subunit to be chosen, and the same name later decides
    ''' which interlock, bead, shim and clip branches run for each segment. Parts are added through
    ''' CreatePartGeoBOM_CreatePart and CreatePartByLookup, and the closing block may attach child
    ''' assemblies to oAssembly.
    ''' </summary>
    Private Sub CreateBOMParts_Forgent_DoubleHungWindow_Sash(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs As CompSegment())
        ' oCom is the shared parent. Its Windows(0) is the window passed to every
        ' CreatePartGeoBOM_CreatePart call and the source of the component part type, so it is
        ' used in place of oWindow for those steps.
        Dim oCom As VSACommon = oWindow.ParentCommon

        Dim CompSegs() As CompSegment
        Dim CompSettings As CompSettings
        ' One instruction list is created here and passed to every part-creation call in the
        ' method. Entries are only appended in this method, never removed, so each later call
        ' receives every Color, Orientation, Species, Parent Assembly, Cut Length and Quantity
        ' entry added before it, in the order they were added.
        Dim BOMInstruction As MultilevelBomInstructionList = New MultilevelBomInstructionList
        Dim iCountGlass As Integer
        Dim oWindow_Glass As AWindow

        Dim BOMPart_FL, BOMPart_FL1, BOMPart_GB1 As MultilevelBomPart
        Dim SpeciesFinishColorInfo1 As MilenixSpeciesFinishColorInfo, SpeciesFinishColorInfo2 As MilenixSpeciesFinishColorInfo
        Dim width, height As Single
        Dim PartType, PartSubType, PartLengthDescHorizontal, PartLenthDescVertical, PartDescription, WindowProductName As String
        Dim ProdSeqCode, ColorCode As String, InteriorSpec, ExteriorSpec As String
        ' Besides the glass shims, these two values also carry the sash clip length and quantity
        ' in the single-sash branch.
        Dim Glass_Shim_Cut_Length, Glass_Shim_Part_Qty As Single

        Dim Weatherstrip_CL, FrameWrapStripLength As String

        ' ProdSeqCode is only consumed by the CreatePartByLookup calls for glass shims and sash
        ' clips.
        ProdSeqCode = CSSharedFunctions.CustomString("ReturnProductSequenceCodeSash", oCom, oWindow)
        ' Weatherstrip_CL is not reassigned anywhere in this method, so sash clip descriptions are
        ' built with an empty color text.
        Weatherstrip_CL = ""
        ColorCode = ""
        ' OW is the first window of the common object, which is not necessarily oWindow; the
        ' component part type question is read from it.
        Dim OW As AWindow = oCom.Windows(0)

        ' ComponentPartType selects the replacement-part branches. While it is empty, each glazing
        ' bead branch below reads the "Replacement Component Part Type" answer instead. Once that
        ' read returns a non-empty value, later branches reuse it without asking again.
        Dim ComponentPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(OW, "Unit", "Component Part Type", True, "")

        Dim CompPerformance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        ' WindowModelType is matched by substring ("Wood", "Glastra/Wood", "Glastra"). SubUnitType
        ' is compared exactly with "Top", "Bottom" or "All".
        Dim WindowModelType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        Dim SubUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True, "")

        ' Info1 holds the interior sash finish and Info2 the exterior one. Every color lookup
        ' below passes exterior first and interior second. Info1.Color is also tested later for
        ' "Midnight" or "Bronze" to choose glazing bead offsets.
        SpeciesFinishColorInfo1 = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True)
        SpeciesFinishColorInfo2 = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True)

        ' Three color codes come from the same lookup with different pattern strings. FL colors
        ' the MW004 sash profile and FL1 the top-sash MW012 interlock. IL1 colors the bottom-sash
        ' MW012 interlock in the non-wood branch.
        Dim ColorCode_FL As String = CreateBOMParts_ForgentColor_LookUp(SpeciesFinishColorInfo2, SpeciesFinishColorInfo1, "Film | Base Color | Film")
        Dim ColorCode_GB As String = ""
        Dim ColorCode_FL1 As String = CreateBOMParts_ForgentColor_LookUp(SpeciesFinishColorInfo2, SpeciesFinishColorInfo1, "Film | Base Color | No Film")
        Dim ColorCode_IL1 As String = CreateBOMParts_ForgentColor_LookUp(SpeciesFinishColorInfo2, SpeciesFinishColorInfo1, "Base Color | Film")

        ' A trailing "Midnight" or "Bronze" on the interlock color causes a fixed number of
        ' trailing characters to be dropped. The two checks run in turn, so the Bronze test sees
        ' the string as it stands after the Midnight trim.
        If ColorCode_IL1.EndsWith("Midnight") Then ' was  =  "Dark Bronze Midnight" replaced with Midnight color 
            ColorCode_IL1 = ColorCode_IL1.Remove(ColorCode_IL1.Length - 11, 11) '  from  ColorCode "Dark Bronze Midnight"
        End If
        If ColorCode_IL1.EndsWith("Bronze") Then
            ColorCode_IL1 = ColorCode_IL1.Remove(ColorCode_IL1.Length - 9, 9)
        End If ' with Bronze Color this cos changes for the Milano

        ' These calls repeat the finish lookups made above and keep only Finish or Color.
        ' ColorCode and InteriorSpec feed the wood glazing bead color, and ExteriorSpec is only
        ' stored.
        ExteriorSpec = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True).Finish
        InteriorSpec = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True).Finish
        ColorCode = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True).Color

        ' Glazing bead color: wood models join the interior color and interior finish with a
        ' space, so color "White" with finish "Paint" gives "White Paint". Other models use the
        ' "Base Color | Film" lookup, the same pattern as ColorCode_IL1 but without its trimming.
        If WindowModelType.Contains("Wood") Then
            ColorCode_GB = ColorCode & " " & InteriorSpec
        Else
            ColorCode_GB = CreateBOMParts_ForgentColor_LookUp(SpeciesFinishColorInfo2, SpeciesFinishColorInfo1, "Base Color | Film")
        End If

        ' WindowProductName is only tested at the end, for "Sash Set", to decide whether cut parts
        ' are split out. The product tree name is only tested for "Studio".
        WindowProductName = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        PartLengthDescHorizontal = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, oWindow)
        Dim bCCSash As Boolean = False
        Dim oWindow_Split As AWindow
        ' Studio sashes get the rail groove value 1.391 on their stiles as well. All other sashes
        ' use 1.37525 on stiles.
        If PartLengthDescHorizontal.Contains("Studio") Then
            bCCSash = True
        End If
        ' The glass search starts from Nothing and a zero count, so the count equals the position
        ' of the current glass subunit in the FindSubUnits result.
        oWindow_Glass = Nothing
        iCountGlass = 0
        ' Chooses the glass subunit that supplies the segment geometry. "Sash" and "Sash - Top"
        ' take the first glass subunit found, and "Sash - Bottom" takes the second. The
        ' single-line If runs both the assignment and Exit For only when the count matches. For
        ' any other assembly name the loop runs to the end and oWindow_Glass stays Nothing.
        For Each oWindow_Split In CommonConstants.FindSubUnits(oWindow, "Glass")
            iCountGlass = iCountGlass + 1
            Select Case oAssembly.Name
                Case "Sash"
                    If iCountGlass = 1 Then oWindow_Glass = oWindow_Split : Exit For
                Case "Sash - Top"
                    If iCountGlass = 1 Then oWindow_Glass = oWindow_Split : Exit For
                Case "Sash - Bottom"
                    If iCountGlass = 2 Then oWindow_Glass = oWindow_Split : Exit For
            End Select
        Next
        ' Segments come from the first glass entry of the chosen subunit, together with that
        ' subunit's window type and facing. This dereference needs the loop above to have found a
        ' matching subunit. The result replaces CompSegs before any earlier value is read.
        CompSegs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(SharedLibrary.CalcComLengthHelpers.GetCompSegments(oWindow_Glass.glass(0).GlassSegments, oWindow_Glass.WindowType, oWindow_Glass.Facing), Nothing)

        ' Species and finish instructions for the assembly are taken from the glass subunit rather
        ' than from oWindow.
        AddSpeciesFinishAssemblyInstructions_WindowSash(oWindow_Glass, oAssembly)

        height = oWindow.Height
        width = oWindow.Width
        ' The per-part working values are reset once before the loop. Inside the loop they are
        ' only overwritten as parts are created, so a step that does not set one of them inherits
        ' the value left by the previous part or segment.
        PartType = ""
        PartLenthDescVertical = ""
        PartSubType = ""
        PartDescription = ""
        Glass_Shim_Cut_Length = 0
        FrameWrapStripLength = ""
        Glass_Shim_Part_Qty = 0
        CompSettings = Nothing
        ' The segment loop walks CompSegs in the order RotateCompSegments returns. Each iSegment
        ' is passed to CreatePartGeoBOM_CreatePart alongside the whole array.
        CompSegs = RotateCompSegments(CompSegs)
        For Each iSegment As CompSegment In CompSegs
            ' The orientations compared below are "Head" and "Sill" for rails and "LeftSide" and
            ' "RightSide" for stiles. Any other value still produces an MW004 part, but with an
            ' empty orientation instruction and the previous PartSubType.
            Dim PartOrientation As String = iSegment.Orientation.ToString
            Dim iTopRailGrooveH, iTopRailGrooveW, iSDSashGrooveW, iSashBottomGrooveH, iSDSashGrooveH, iSashBottomGrooveW As Single
            Dim iSashTopGrooveH, iSashTopGrooveW, iLugThicknes, BabSash, iSashTopGrooveHE, iSashBottomGrooveHE, iSDSashGrooveHE, iSDSashGrooveWE As Single
            ' In VB, a local declared inside a loop body without an initializer keeps its value
            ' from the previous iteration. These explicit zero assignments therefore stop one
            ' segment's groove offsets from leaking into the next.
            iSashBottomGrooveW = 0
            iSDSashGrooveHE = 0
            iSDSashGrooveW = 0
            iTopRailGrooveW = 0
            iSashBottomGrooveHE = 0
            iSDSashGrooveH = 0
            iSashBottomGrooveH = 0
            iSashTopGrooveH = 0
            iTopRailGrooveH = 0
            iSashTopGrooveW = 0
            iSDSashGrooveWE = 0
            iLugThicknes = 0
            BabSash = 0
            iSashTopGrooveHE = iSashTopGrooveW

            ' The orientation instruction text is "Horizontal" for Head and Sill, "Vertical" for
            ' the sides, and empty for anything else.
            PartLenthDescVertical = ""
            If PartOrientation = "Head" Or PartOrientation = "Sill" Then
                PartLenthDescVertical = "Horizontal"
            ElseIf PartOrientation = "LeftSide" Or PartOrientation = "RightSide" Then
                PartLenthDescVertical = "Vertical"
            End If


            ' Every segment first gets an MW004 vinyl profile. Rails set the sash-bottom and
            ' top-rail groove values, and stiles set the side and sash-top values, leaving the
            ' other pair at zero. A Head segment therefore passes 0, 1.391, 0, 1.391 in the four
            ' groove positions.
            PartType = "MW004"
            If (PartOrientation = "Head") Or (PartOrientation = "Sill") Then
                PartSubType = "Rail"
                iSashBottomGrooveH = 1.391
                iTopRailGrooveH = 1.391
            ElseIf (PartOrientation = "LeftSide") Or (PartOrientation = "RightSide") Then
                '================ Calculation of groove height==============
                PartSubType = "Stile"
                ' Studio stiles use 1.391, the same value as the rails. Other stiles use 1.37525.
                If bCCSash Then
                    iSDSashGrooveH = 1.391
                    iSashTopGrooveH = 1.391
                Else
                    iSDSashGrooveH = 1.37525
                    iSashTopGrooveH = 1.37525
                End If
            End If

            '=============================================================
            BOMInstruction.Add(New MultilevelBomInstruction("Color", ColorCode_FL))
            ' Both the FL color and this orientation entry are appended before the profile is
            ' created, so they are the last two instructions the profile sees.
            BOMInstruction.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
            ' Renames rails by assembly. In the top sash, Head becomes "Top Rail" and Sill "Keeper
            ' Rail". In the bottom sash, Head becomes "Lock Rail" and Sill "Bottom Rail". In a
            ' plain "Sash" no name test matches, so rails stay "Rail" and stiles stay "Stile".
            If (PartOrientation = "Head") Or (PartOrientation = "Sill") Then
                If (oAssembly.Name.Contains("Top")) And (PartOrientation = "Head") Then
                    PartSubType = "Top Rail"
                ElseIf (oAssembly.Name.Contains("Top")) And (PartOrientation = "Sill") Then
                    PartSubType = "Keeper Rail"
                End If
                If (oAssembly.Name.Contains("Bottom")) And (PartOrientation = "Head") Then
                    PartSubType = "Lock Rail"
                ElseIf (oAssembly.Name.Contains("Bottom")) And (PartOrientation = "Sill") Then
                    PartSubType = "Bottom Rail"
                End If
            ElseIf (PartOrientation = "LeftSide") Or (PartOrientation = "RightSide") Then
                If ((oAssembly.Name.Contains("Bottom")) Or (oAssembly.Name.Contains("Top"))) And ((PartOrientation = "LeftSide") Or (PartOrientation = "RightSide")) Then
                    PartSubType = "Stile"
                End If
            End If
            ' The profile description uses the FL color with empty orientation text, whereas the
            ' later parts pass PartOrientation into their descriptions.
            PartDescription = BOM_CreatePartDescription(PartSubType, "", ColorCode_FL, "", False)

            ' The four groove offsets go in the fixed order iSDSashGrooveH, iSashBottomGrooveH,
            ' iSashTopGrooveH, iTopRailGrooveH, after four zero arguments and before fourteen
            ' string codes. CompSettings, the last argument, is the value the following
            ' CreatePartGeoBOM_CreatePart call receives.
            CreatePartGeoBOM_GetCompSettings( _
            0, 0, _
            0, 0, _
            iSDSashGrooveH, iSashBottomGrooveH, _
            iSashTopGrooveH, iTopRailGrooveH, _
            "", "", _
            "", "", _
            "", "", _
            "", "", _
            "", "", _
            "", "", _
            "", "", _
            CompSettings)
            ' Creates the profile under oAssembly from the segment and CompSettings. The Boolean
            ' result is ignored here; it is only tested where a second glazing bead copy is
            ' wanted.
            CreatePartGeoBOM_CreatePart( _
            PartDescription, PartType, "Vinyl Extrusion", PartSubType, 0, CompSettings, _
            oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction)

            ' Top-sash extras. "Glastra/Wood" must be tested before plain "Glastra", because any
            ' model containing "Glastra/Wood" also contains "Glastra". A model with neither string
            ' gets only the glass shim.
            If oAssembly.Name = "Sash - Top" Then
                If WindowModelType.Contains("Glastra/Wood") Then
                    ' Only the Sill segment of the top sash gets the MW012 interlock. It uses the
                    ' FL1 color, rail offsets of 1.281125 and the "HD" and "SL" codes in its
                    ' settings. Its side offsets are still zero from the reset, because a Sill is
                    ' a rail.
                    If PartOrientation = "Sill" Then
                        PartType = "MW012"
                        PartSubType = "Interlock"
                        iSashBottomGrooveH = 1.281125 'was 1.2852
                        iTopRailGrooveH = 1.281125 'was 1.2852

                        BOMInstruction.Add(New MultilevelBomInstruction("Color", ColorCode_FL1))
                        BOMInstruction.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                        PartDescription = BOM_CreatePartDescription(PartSubType, "", ColorCode_FL1, PartOrientation, False)
                        CreatePartGeoBOM_GetCompSettings( _
                        0, 0, _
                        0, 0, _
                        iSDSashGrooveH, iSashBottomGrooveH, _
                        iSashTopGrooveH, iTopRailGrooveH, _
                        "", "", _
                        "", "HD", _
                        "", "", _
                        "", "", _
                        "", "", _
                        "SL", "", _
                        "", "", _
                        CompSettings)
                        CreatePartGeoBOM_CreatePart( _
                        PartDescription, PartType, "Vinyl Extrusion", PartSubType, 0, CompSettings, _
                        oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction)
                    End If
                    'XX20200311 Milano calc glazing bead thk
                    PartType = "MW020"
                    ' Every top-sash segment of the wood model gets a gray MW020 receptor with
                    ' side offsets of -0.65625 and rail offsets of 0.172. The Sill cover further
                    ' down only partly overwrites these values.
                    PartSubType = "Glazing Bead Receptor"
                    iSDSashGrooveH = -0.65625 '21mm with 5 thk bead
                    iSashBottomGrooveH = 0.172
                    iSashTopGrooveH = -0.65625
                    iTopRailGrooveH = 0.172
                    BOMInstruction.Add(New MultilevelBomInstruction("Color", "Gray"))
                    BOMInstruction.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                    PartDescription = BOM_CreatePartDescription(PartSubType, "", "Gray", PartOrientation, False)
                    CreatePartGeoBOM_GetCompSettings( _
                    0, 0, _
                    0, 0, _
                    iSDSashGrooveH, iSashBottomGrooveH, _
                    iSashTopGrooveH, iTopRailGrooveH, _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    CompSettings)
                    CreatePartGeoBOM_CreatePart( _
                    PartDescription, PartType, "Vinyl Extrusion", PartSubType, 0, CompSettings, _
                    oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction)
                    ' Fallback read: the replacement answer is fetched only while
                    ' ComponentPartType is still empty. After it returns a non-empty value, the
                    ' later branches skip this read.
                    If ComponentPartType = "" Then ComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCom.Windows(0), "Unit", "Replacement Component Part Type", True, "")
                    ' For a glazing bead replacement on the top sash, the receptor is created a
                    ' second time. When that call returns True, the last entry of oAssembly.Parts
                    ' is treated as the new copy. It receives the glazing bead component
                    ' instructions plus its own Color and Orientation entries.
                    If ComponentPartType = "Glazing Bead" And SubUnitType = "Top" Then
                        If CreatePartGeoBOM_CreatePart( _
                              PartDescription, PartType, "Vinyl Extrusion", PartSubType, 0, CompSettings, _
                              oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction) Then
                            BOMPart_GB1 = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(BOMPart_GB1, oAssembly)

                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                        End If
                    End If
                    '================================================
                    If (PartOrientation = "Head") Or (PartOrientation = "LeftSide") Or (PartOrientation = "RightSide") Then
                        PartType = "1448"
                        PartSubType = "Glazing Bead Cover"
                        iSDSashGrooveH = 0 - 0.03125  '21mm with 5 thk bead
                        iSashBottomGrooveH = 1.2815
                        iSashTopGrooveH = 0 - 0.03125 '21mm with 5 thk bead
                        iTopRailGrooveH = 1.2815
                        BOMInstruction.Add(New MultilevelBomInstruction("Color", ColorCode_GB))
                        BOMInstruction.Add(New MultilevelBomInstruction("Species", "Pine"))
                        BOMInstruction.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                        PartDescription = BOM_CreatePartDescription(PartSubType, "", ColorCode_GB, PartOrientation, False)
                        CreatePartGeoBOM_GetCompSettings( _
                        0, 0, _
                        0, 0, _
                        iSDSashGrooveH, iSashBottomGrooveH, _
                        iSashTopGrooveH, iTopRailGrooveH, _
                        "", "", _
                        "", "SD", _
                        "", "", _
                        "", "", _
                        "", "", _
                        "SD", "", _
                        "", "", _
                        CompSettings)
                        ' Creates the cover for this segment. The replacement copy below follows
                        ' the same last-part pattern as the receptor, adding Color, Species and
                        ' Orientation to the copy itself.
                        CreatePartGeoBOM_CreatePart( _
                        PartDescription, PartType, "Wood Part", PartSubType, 0, CompSettings, oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction)
                        If ComponentPartType = "" Then ComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCom.Windows(0), "Unit", "Replacement Component Part Type", True, "")
                        If ComponentPartType = "Glazing Bead" And SubUnitType = "Top" Then
                            If CreatePartGeoBOM_CreatePart( _
                                  PartDescription, PartType, "Wood Part", PartSubType, 0, CompSettings, _
                                  oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction) Then
                                BOMPart_GB1 = oAssembly.Parts(oAssembly.Parts.Count - 1)
                                AddComponentPartsInstructions_GlazingBead(BOMPart_GB1, oAssembly)

                                BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Color", ColorCode_GB))
                                BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                            End If
                        End If

                        '=================================================
                    ElseIf PartOrientation = "Sill" Then
                        ' The Sill cover only resets the two rail offsets, to 0.14075.
                        ' iSDSashGrooveH and iSashTopGrooveH still hold -0.65625 from the receptor
                        ' step above and reach CompSettings unchanged.
                        PartType = "1124"
                        PartSubType = "Glazing Bead Cover"
                        'The sash top cover height is different from Championship.
                        iSashBottomGrooveH = 0.14075  '21mm with 5 thk bead
                        iTopRailGrooveH = 0.14075  '21mm with 5 thk bead
                        BOMInstruction.Add(New MultilevelBomInstruction("Color", ColorCode_GB))
                        BOMInstruction.Add(New MultilevelBomInstruction("Species", "Pine"))
                        BOMInstruction.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                        PartDescription = BOM_CreatePartDescription(PartSubType, "", ColorCode_GB, PartOrientation, False)
                        CreatePartGeoBOM_GetCompSettings( _
                        0, 0, _
                        0, 0, _
                        iSDSashGrooveH, iSashBottomGrooveH, _
                        iSashTopGrooveH, iTopRailGrooveH, _
                        "", "", _
                        "", "SD", _
                        "", "", _
                        "", "", _
                        "", "", _
                        "SD", "", _
                        "", "", _
                        CompSettings)
                        CreatePartGeoBOM_CreatePart( _
                        PartDescription, PartType, "Wood Part", PartSubType, 0, CompSettings, _
                        oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction)
                        ' This is the same fallback and replacement test as for the other top-sash
                        ' beads, so a Sill cover replacement is created twice, once as the regular
                        ' part and once as the flagged copy.
                        If ComponentPartType = "" Then ComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCom.Windows(0), "Unit", "Replacement Component Part Type", True, "")
                        If ComponentPartType = "Glazing Bead" And SubUnitType = "Top" Then
                            If CreatePartGeoBOM_CreatePart( _
                                  PartDescription, PartType, "Wood Part", PartSubType, 0, CompSettings, _
                                  oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction) Then
                                BOMPart_GB1 = oAssembly.Parts(oAssembly.Parts.Count - 1)

                                AddComponentPartsInstructions_GlazingBead(BOMPart_GB1, oAssembly)
                                BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Color", ColorCode_GB))
                                BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                                BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                            End If
                        End If
                    End If
                    '==========================================================================================================
                ElseIf WindowModelType.Contains("Glastra") Then
                    ' Non-wood Glastra top sash: the Sill gets the MW012 interlock in the FL1
                    ' color with rail offsets of 1.281125. After that, every segment gets an MW040
                    ' vinyl glazing bead.
                    If PartOrientation = "Sill" Then
                        PartType = "MW012"
                        PartSubType = "Interlock"
                        If SpeciesFinishColorInfo1.Color.Contains("Midnight") Or SpeciesFinishColorInfo1.Color.Contains("Bronze") Then
                            iSashBottomGrooveH = 1.281125 'was 1.2852
                            iTopRailGrooveH = 1.281125 'was 1.2852
                        Else
                            iSashBottomGrooveH = 1.281125
                            iTopRailGrooveH = 1.281125
                        End If
                        BOMInstruction.Add(New MultilevelBomInstruction("Color", ColorCode_FL1))
                        BOMInstruction.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                        PartDescription = BOM_CreatePartDescription(PartSubType, "", ColorCode_FL1, PartOrientation, False)
                        CreatePartGeoBOM_GetCompSettings( _
                        0, 0, _
                        0, 0, _
                        iSDSashGrooveH, iSashBottomGrooveH, _
                        iSashTopGrooveH, iTopRailGrooveH, _
                        "", "", _
                        "", "HD", _
                        "", "", _
                        "", "", _
                        "", "", _
                        "SL", "", _
                        "", "", _
                        CompSettings)
                        CreatePartGeoBOM_CreatePart( _
                        PartDescription, PartType, "Vinyl Extrusion", PartSubType, 0, CompSettings, _
                        oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction)
                    End If
                    'check for Thickness depending on the color

                    PartType = "MW040"
                    PartSubType = "Glazing Bead"
                    ' Bead offsets follow the interior sash color. If it contains "Midnight" or
                    ' "Bronze", the sides get 0.140625 and the rails 0.15625; otherwise the sides
                    ' get 0.15625 and the rails 0.172. For example, an interior color "Dark
                    ' Bronze" takes the first pair.
                    If SpeciesFinishColorInfo1.Color.Contains("Midnight") Or SpeciesFinishColorInfo1.Color.Contains("Bronze") Then
                        iSDSashGrooveH = 0.140625 '21mm with 5 thk bead
                        iSashBottomGrooveH = 0.15625
                        iSashTopGrooveH = 0.140625
                        iTopRailGrooveH = 0.15625
                    Else
                        iSDSashGrooveH = 0.15625 '21mm with 5 thk bead
                        iSashBottomGrooveH = 0.172
                        iSashTopGrooveH = 0.15625
                        iTopRailGrooveH = 0.172
                    End If

                    ' The MW040 bead takes ColorCode_GB, which for non-wood models is the
                    ' untrimmed "Base Color | Film" lookup.
                    BOMInstruction.Add(New MultilevelBomInstruction("Color", ColorCode_GB))
                    BOMInstruction.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                    PartDescription = BOM_CreatePartDescription(PartSubType, "", ColorCode_GB, PartOrientation, False)

                    CreatePartGeoBOM_GetCompSettings( _
                    0, 0, _
                    0, 0, _
                    iSDSashGrooveH, iSashBottomGrooveH, _
                    iSashTopGrooveH, iTopRailGrooveH, _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    CompSettings)
                    CreatePartGeoBOM_CreatePart( _
                    PartDescription, PartType, "Vinyl Extrusion", PartSubType, 0, CompSettings, _
                    oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction)
                    If ComponentPartType = "" Then ComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCom.Windows(0), "Unit", "Replacement Component Part Type", True, "")
                    ' The top-sash MW040 replacement copy is made only when SubUnitType is exactly
                    ' "Top". The copy gets the glazing bead component instructions plus Color and
                    ' Orientation.
                    If ComponentPartType = "Glazing Bead" And SubUnitType = "Top" Then
                        If CreatePartGeoBOM_CreatePart( _
                              PartDescription, PartType, "Vinyl Extrusion", PartSubType, 0, CompSettings, _
                              oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction) Then
                            BOMPart_GB1 = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(BOMPart_GB1, oAssembly)
                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Color", ColorCode_GB))
                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                        End If
                    End If
                End If
                If PartOrientation = "Sill" Then
                End If
                ' Each top-sash segment adds one glass shim entry with cut length 4 and quantity
                ' 8, whatever the model. A sash with four segments therefore lists four such
                ' entries. Cut Length and Quantity are added as instructions and the quantity is
                ' also passed directly.
                PartSubType = "Glass Shim"
                PartType = "BDHMW"
                PartDescription = BOM_CreatePartDescription(PartSubType, "", "", "", False)
                Glass_Shim_Cut_Length = 4
                Glass_Shim_Part_Qty = 8
                BOMInstruction.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                BOMInstruction.Add(New MultilevelBomInstruction("Cut Length", Glass_Shim_Cut_Length))
                BOMInstruction.Add(New MultilevelBomInstruction("Quantity", Glass_Shim_Part_Qty))
                ' The shim is created by lookup under the "Vinyl Component" category with the
                ' fixed code string passed third and the product sequence code.
                CreatePartByLookup( _
                    oAssembly, _
                    "Vinyl Component", PartType, "1100000241", _
                    PartDescription, Glass_Shim_Part_Qty, "", _
                    PartSubType, ProdSeqCode, _
                    BOMInstruction, Nothing)
            ElseIf oAssembly.Name = "Sash - Bottom" Then
                ' Bottom-sash wood model: the Head segment gets two parts. The first is a 1449
                ' CheckRail Lift wood part in the glazing bead color with Pine; the second is an
                ' MW030 Interlock Receptor in "Sahara". Both use rail offsets of 1.281125 and the
                ' "HD" and "SL" codes.
                If WindowModelType.Contains("Glastra/Wood") Then
                    If PartOrientation = "Head" Then
                        PartType = "1449" '  Sash top lift needed 
                        PartSubType = "CheckRail Lift"
                        iSashBottomGrooveH = 1.281125 '1.28125
                        iTopRailGrooveH = 1.281125 '1.28125
                        BOMInstruction.Add(New MultilevelBomInstruction("Color", ColorCode_GB))
                        BOMInstruction.Add(New MultilevelBomInstruction("Species", "Pine"))
                        BOMInstruction.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                        PartDescription = BOM_CreatePartDescription(PartSubType, "", ColorCode_GB, PartOrientation, False)
                        CreatePartGeoBOM_GetCompSettings( _
                        0, 0, _
                        0, 0, _
                        iSDSashGrooveH, iSashBottomGrooveH, _
                        iSashTopGrooveH, iTopRailGrooveH, _
                        "", "", _
                        "", "HD", _
                        "", "", _
                        "", "", _
                        "", "", _
                        "SL", "", _
                        "", "", _
                        CompSettings)
                        CreatePartGeoBOM_CreatePart( _
                        PartDescription, PartType, "Wood Part", PartSubType, 0, CompSettings, _
                        oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction)
                        PartType = "MW030"
                        PartSubType = "Interlock Receptor"
                        iSashBottomGrooveH = 1.281125 '1.28125
                        iTopRailGrooveH = 1.281125 '1.28125
                        BOMInstruction.Add(New MultilevelBomInstruction("Color", "Sahara"))
                        BOMInstruction.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                        PartDescription = BOM_CreatePartDescription(PartSubType, "", "Sahara", PartOrientation, False)
                        CreatePartGeoBOM_GetCompSettings( _
                        0, 0, _
                        0, 0, _
                        iSDSashGrooveH, iSashBottomGrooveH, _
                        iSashTopGrooveH, iTopRailGrooveH, _
                        "", "", _
                        "", "HD", _
                        "", "", _
                        "", "", _
                        "", "", _
                        "SL", "", _
                        "", "", _
                        CompSettings)
                        CreatePartGeoBOM_CreatePart( _
                        PartDescription, PartType, "Vinyl Extrusion", PartSubType, 0, CompSettings, _
                        oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction)
                    End If
                    'XX20200311 Milano calc glazing bead thk
                    PartType = "MW020"
                    ' The bottom-sash wood receptor matches the top one: a gray MW020 with side
                    ' offsets of -0.65625 and rail offsets of 0.172 on every segment.
                    PartSubType = "Glazing Bead Receptor"
                    iSDSashGrooveH = -0.65625 '21mm with 5 thk bead
                    iSashBottomGrooveH = 0.172
                    iSashTopGrooveH = -0.65625
                    iTopRailGrooveH = 0.172
                    BOMInstruction.Add(New MultilevelBomInstruction("Color", "Gray"))
                    BOMInstruction.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                    PartDescription = BOM_CreatePartDescription(PartSubType, "", "Gray", PartOrientation, False)
                    CreatePartGeoBOM_GetCompSettings( _
                    0, 0, _
                    0, 0, _
                    iSDSashGrooveH, iSashBottomGrooveH, _
                    iSashTopGrooveH, iTopRailGrooveH, _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    CompSettings)
                    CreatePartGeoBOM_CreatePart( _
                    PartDescription, PartType, "Vinyl Extrusion", PartSubType, 0, CompSettings, _
                    oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction)
                    If ComponentPartType = "" Then ComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCom.Windows(0), "Unit", "Replacement Component Part Type", True, "")
                    ' The bottom-sash replacement copies are made only when SubUnitType is exactly
                    ' "Bottom", so a "Top" answer leaves this assembly with the regular parts
                    ' only.
                    If ComponentPartType = "Glazing Bead" And SubUnitType = "Bottom" Then
                        If CreatePartGeoBOM_CreatePart( _
                              PartDescription, PartType, "Vinyl Extrusion", PartSubType, 0, CompSettings, _
                              oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction) Then
                            BOMPart_GB1 = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(BOMPart_GB1, oAssembly)
                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                        End If
                    End If
                    ' Unlike the top sash, every bottom-sash segment of the wood model uses cover
                    ' 1448 with no Sill variant. Its side offsets are -0.265625 instead of
                    ' -0.03125, and its rail offsets are 1.2815.
                    PartType = "1448"
                    PartSubType = "Glazing Bead Cover"
                    iSDSashGrooveH = 0 - 0.265625 '21mm with 5 thk bead
                    iSashBottomGrooveH = 1.2815
                    iSashTopGrooveH = 0 - 0.265625 '21mm with 5 thk bead
                    iTopRailGrooveH = 1.2815
                    BOMInstruction.Add(New MultilevelBomInstruction("Color", ColorCode_GB))
                    BOMInstruction.Add(New MultilevelBomInstruction("Species", "Pine"))
                    BOMInstruction.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                    PartDescription = BOM_CreatePartDescription(PartSubType, "", ColorCode_GB, PartOrientation, False)
                    CreatePartGeoBOM_GetCompSettings( _
                    0, 0, _
                    0, 0, _
                    iSDSashGrooveH, iSashBottomGrooveH, _
                    iSashTopGrooveH, iTopRailGrooveH, _
                    "", "", _
                    "", "SD", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "SD", "", _
                    "", "", _
                    CompSettings)
                    CreatePartGeoBOM_CreatePart( _
                    PartDescription, PartType, "Wood Part", PartSubType, 0, CompSettings, _
                    oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction)
                    If ComponentPartType = "" Then ComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCom.Windows(0), "Unit", "Replacement Component Part Type", True, "")
                    If ComponentPartType = "Glazing Bead" And SubUnitType = "Bottom" Then
                        If CreatePartGeoBOM_CreatePart( _
                              PartDescription, PartType, "Wood Part", PartSubType, 0, CompSettings, _
                              oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction) Then
                            BOMPart_GB1 = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(BOMPart_GB1, oAssembly)
                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Color", ColorCode_GB))
                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                        End If
                    End If
                    '================================================
                ElseIf WindowModelType.Contains("Glastra") Then
                    ' Non-wood Glastra bottom sash: the interlock goes on the Head rather than the
                    ' Sill. Its rail offsets are 1.281125, as for the top sash.
                    If PartOrientation = "Head" Then
                        PartType = "MW012"
                        PartSubType = "Interlock"
                        If SpeciesFinishColorInfo1.Color.Contains("Midnight") Or SpeciesFinishColorInfo1.Color.Contains("Bronze") Then
                            iSashBottomGrooveH = 1.281125 'was 1.2852
                            iTopRailGrooveH = 1.281125 'was 1.2852
                        Else
                            iSashBottomGrooveH = 1.281125
                            iTopRailGrooveH = 1.281125
                        End If
                        ' The bottom interlock takes ColorCode_IL1, the trimmed "Base Color |
                        ' Film" lookup from the start. Midnight and Bronze interlocks therefore
                        ' carry the shortened code, while the top interlock uses FL1.
                        BOMInstruction.Add(New MultilevelBomInstruction("Color", ColorCode_IL1))
                        BOMInstruction.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                        PartDescription = BOM_CreatePartDescription(PartSubType, "", ColorCode_IL1, PartOrientation, False)
                        CreatePartGeoBOM_GetCompSettings( _
                        0, 0, _
                        0, 0, _
                        iSDSashGrooveH, iSashBottomGrooveH, _
                        iSashTopGrooveH, iTopRailGrooveH, _
                        "", "", _
                        "", "HD", _
                        "", "", _
                        "", "", _
                        "", "", _
                        "SL", "", _
                        "", "", _
                        CompSettings)
                        CreatePartGeoBOM_CreatePart( _
                        PartDescription, PartType, "Vinyl Extrusion", PartSubType, 0, CompSettings, _
                        oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction)
                    End If
                    'check for Thickness depending on the color

                    PartType = "MW040"
                    PartSubType = "Glazing Bead"
                    ' This is the same interior-color test as for the top sash: Midnight or Bronze
                    ' gives sides 0.140625 and rails 0.15625, otherwise 0.15625 and 0.172.
                    If SpeciesFinishColorInfo1.Color.Contains("Midnight") Or SpeciesFinishColorInfo1.Color.Contains("Bronze") Then
                        iSDSashGrooveH = 0.140625 '21mm with 5 thk bead
                        iSashBottomGrooveH = 0.15625
                        iSashTopGrooveH = 0.140625
                        iTopRailGrooveH = 0.15625
                    Else
                        iSDSashGrooveH = 0.15625 '21mm with 5 thk bead
                        iSashBottomGrooveH = 0.172
                        iSashTopGrooveH = 0.15625
                        iTopRailGrooveH = 0.172
                    End If

                    BOMInstruction.Add(New MultilevelBomInstruction("Color", ColorCode_GB))
                    BOMInstruction.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                    PartDescription = BOM_CreatePartDescription(PartSubType, "", ColorCode_GB, PartOrientation, False)
                    CreatePartGeoBOM_GetCompSettings( _
                    0, 0, _
                    0, 0, _
                    iSDSashGrooveH, iSashBottomGrooveH, _
                    iSashTopGrooveH, iTopRailGrooveH, _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    CompSettings)
                    CreatePartGeoBOM_CreatePart( _
                    PartDescription, PartType, "Vinyl Extrusion", PartSubType, 0, CompSettings, _
                    oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction)
                    If ComponentPartType = "" Then ComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCom.Windows(0), "Unit", "Replacement Component Part Type", True, "")
                    ' The bottom-sash MW040 replacement copy again needs SubUnitType "Bottom".
                    If ComponentPartType = "Glazing Bead" And SubUnitType = "Bottom" Then
                        If CreatePartGeoBOM_CreatePart( _
                              PartDescription, PartType, "Vinyl Extrusion", PartSubType, 0, CompSettings, _
                              oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction) Then
                            BOMPart_GB1 = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(BOMPart_GB1, oAssembly)
                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Color", ColorCode_GB))
                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                        End If
                    End If
                End If
                If PartOrientation = "Head" Then
                ElseIf PartOrientation = "Sill" Then
                End If

                ' The bottom-sash glass shim matches the top one: cut length 4 and quantity 8 for
                ' each segment, filed with a "Sash" parent instruction.
                PartSubType = "Glass Shim"
                PartType = "BDHMW"
                PartDescription = BOM_CreatePartDescription(PartSubType, "", "", "", False)
                Glass_Shim_Cut_Length = 4
                Glass_Shim_Part_Qty = 8
                BOMInstruction.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                BOMInstruction.Add(New MultilevelBomInstruction("Cut Length", Glass_Shim_Cut_Length))
                BOMInstruction.Add(New MultilevelBomInstruction("Quantity", Glass_Shim_Part_Qty))
                CreatePartByLookup( _
                    oAssembly, _
                    "Vinyl Component", PartType, "1100000241", _
                    PartDescription, Glass_Shim_Part_Qty, "", _
                    PartSubType, ProdSeqCode, _
                    BOMInstruction, Nothing)

            ElseIf oAssembly.Name = "Sash" Then
                ' A single "Sash" assembly gets a glass shim quantity of 2 for each segment
                ' instead of 8, with the same cut length of 4 and the same lookup code.
                PartSubType = "Glass Shim"
                PartType = "BDHMW"
                PartDescription = BOM_CreatePartDescription(PartSubType, "", "", "", False)
                Glass_Shim_Cut_Length = 4
                Glass_Shim_Part_Qty = 2
                BOMInstruction.Add(New MultilevelBomInstruction("Parent Assembly", "Sash"))
                BOMInstruction.Add(New MultilevelBomInstruction("Cut Length", Glass_Shim_Cut_Length))
                BOMInstruction.Add(New MultilevelBomInstruction("Quantity", Glass_Shim_Part_Qty))
                CreatePartByLookup( _
                    oAssembly, _
                    "Vinyl Component", PartType, "1100000241", _
                    PartDescription, Glass_Shim_Part_Qty, "", _
                    PartSubType, ProdSeqCode, _
                    BOMInstruction, Nothing)

                ' Sash clips reuse the shim variables with cut length 2. The quantity is 1 for
                ' Head or Sill and 2 for each side, so a sash with two rails and two stiles totals
                ' 1 + 1 + 2 + 2 = 6 clips. Any other orientation keeps the shim quantity of 2.
                PartSubType = "Sash Clip"
                PartType = "MW032"
                PartDescription = BOM_CreatePartDescription(PartSubType, "", Weatherstrip_CL, PartOrientation, False)
                Glass_Shim_Cut_Length = 2
                If PartOrientation = "Sill" Or PartOrientation = "Head" Then
                    Glass_Shim_Part_Qty = 1
                ElseIf PartOrientation = "LeftSide" Or PartOrientation = "RightSide" Then
                    Glass_Shim_Part_Qty = 2
                End If
                ' The clip gets an empty Color entry and a "Frame" parent instruction. Unlike the
                ' shim, it passes PartType itself as the code argument and is filed as "Vinyl
                ' Extrusion".
                BOMInstruction.Add(New MultilevelBomInstruction("Color", ""))
                BOMInstruction.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                BOMInstruction.Add(New MultilevelBomInstruction("Cut Length", Glass_Shim_Cut_Length))
                BOMInstruction.Add(New MultilevelBomInstruction("Quantity", Glass_Shim_Part_Qty))
                CreatePartByLookup(oAssembly, "Vinyl Extrusion", PartType, PartType, PartDescription, Glass_Shim_Part_Qty, "", _
                                      PartSubType, ProdSeqCode, BOMInstruction, Nothing)

                ' Single-sash wood model: every segment gets a gray MW020 receptor with side
                ' offsets of -0.6405 and rail offsets of 0.172. A 1448 cover follows, with side
                ' offsets of -0.219 and rail offsets of 1.2815.
                If WindowModelType.Contains("Glastra/Wood") Then
                    'XX20200311 Milano calc glazing bead thk
                    PartType = "MW020"
                    PartSubType = "Glazing Bead Receptor"
                    iSDSashGrooveH = -0.6405 '21mm with 5 thk bead
                    iSashBottomGrooveH = 0.172
                    iSashTopGrooveH = -0.6405
                    iTopRailGrooveH = 0.172
                    BOMInstruction.Add(New MultilevelBomInstruction("Color", "Gray"))
                    BOMInstruction.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                    PartDescription = BOM_CreatePartDescription(PartSubType, "", "Gray", PartOrientation, False)
                    CreatePartGeoBOM_GetCompSettings( _
                    0, 0, _
                    0, 0, _
                    iSDSashGrooveH, iSashBottomGrooveH, _
                    iSashTopGrooveH, iTopRailGrooveH, _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    CompSettings)
                    CreatePartGeoBOM_CreatePart( _
                    PartDescription, PartType, "Vinyl Extrusion", PartSubType, 0, CompSettings, _
                    oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction)

                    If ComponentPartType = "" Then ComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCom.Windows(0), "Unit", "Replacement Component Part Type", True, "")
                    ' For a plain "Sash" assembly, the replacement copy depends only on
                    ' ComponentPartType; SubUnitType is not checked.
                    If ComponentPartType = "Glazing Bead" Then
                        If CreatePartGeoBOM_CreatePart( _
                              PartDescription, PartType, "Vinyl Extrusion", PartSubType, 0, CompSettings, _
                              oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction) Then
                            BOMPart_GB1 = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(BOMPart_GB1, oAssembly)
                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Color", "Gray"))
                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                        End If
                    End If
                    ' Creates the cover with the same "SD" codes and Pine species as the top and
                    ' bottom wood covers, but with its own side offset.
                    PartType = "1448"
                    PartSubType = "Glazing Bead Cover"
                    iSDSashGrooveH = 0 - 0.219 '21mm with 5 thk bead
                    iSashBottomGrooveH = 1.2815
                    iSashTopGrooveH = 0 - 0.219 '21mm with 5 thk bead
                    iTopRailGrooveH = 1.2815
                    BOMInstruction.Add(New MultilevelBomInstruction("Color", ColorCode_GB))
                    BOMInstruction.Add(New MultilevelBomInstruction("Species", "Pine"))
                    BOMInstruction.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                    PartDescription = BOM_CreatePartDescription(PartSubType, "", ColorCode_GB, PartOrientation, False)
                    CreatePartGeoBOM_GetCompSettings( _
                    0, 0, _
                    0, 0, _
                    iSDSashGrooveH, iSashBottomGrooveH, _
                    iSashTopGrooveH, iTopRailGrooveH, _
                    "", "", _
                    "", "SD", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "SD", "", _
                    "", "", _
                    CompSettings)
                    CreatePartGeoBOM_CreatePart( _
                    PartDescription, PartType, "Wood Part", PartSubType, 0, CompSettings, _
                    oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction)
                    If ComponentPartType = "" Then ComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCom.Windows(0), "Unit", "Replacement Component Part Type", True, "")
                    If ComponentPartType = "Glazing Bead" Then
                        If CreatePartGeoBOM_CreatePart( _
                              PartDescription, PartType, "Wood Part", PartSubType, 0, CompSettings, _
                              oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction) Then
                            BOMPart_GB1 = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(BOMPart_GB1, oAssembly)
                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Color", ColorCode_GB))
                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                        End If
                    End If
                    '================================================
                ElseIf WindowModelType.Contains("Glastra") Then
                    ' Single-sash non-wood model: the MW040 bead uses 0.172 in all four groove
                    ' positions, with no color-dependent choice.
                    PartType = "MW040"
                    PartSubType = "Glazing Bead"
                    iSDSashGrooveH = 0.172 '21mm with 5 thk bead
                    iSashBottomGrooveH = 0.172
                    iSashTopGrooveH = 0.172
                    iTopRailGrooveH = 0.172

                    BOMInstruction.Add(New MultilevelBomInstruction("Color", ColorCode_GB))
                    BOMInstruction.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                    PartDescription = BOM_CreatePartDescription(PartSubType, "", ColorCode_GB, PartOrientation, False)
                    CreatePartGeoBOM_GetCompSettings( _
                    0, 0, _
                    0, 0, _
                    iSDSashGrooveH, iSashBottomGrooveH, _
                    iSashTopGrooveH, iTopRailGrooveH, _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    "", "", _
                    CompSettings)
                    CreatePartGeoBOM_CreatePart( _
                    PartDescription, PartType, "Vinyl Extrusion", PartSubType, 0, CompSettings, _
                    oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction)
                    If ComponentPartType = "" Then ComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oCom.Windows(0), "Unit", "Replacement Component Part Type", True, "")
                    If ComponentPartType = "Glazing Bead" Then
                        If CreatePartGeoBOM_CreatePart( _
                              PartDescription, PartType, "Vinyl Extrusion", PartSubType, 0, CompSettings, _
                              oCom.Windows(0), oAssembly, CompSegs, iSegment, BOMInstruction) Then
                            BOMPart_GB1 = oAssembly.Parts(oAssembly.Parts.Count - 1)
                            AddComponentPartsInstructions_GlazingBead(BOMPart_GB1, oAssembly)
                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Color", ColorCode_GB))
                            BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("Orientation", PartLenthDescVertical))
                        End If
                    End If
                End If
            End If
        Next

        ' After all segments, the "Unit Type" answer decides whether cut parts are split out. t1
        ' and b1 mark a sash-only order for just the top or just the bottom sash, so that only the
        ' matching assembly is split.
        Dim SubUnitType1 As String
        SubUnitType1 = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        Dim t1 As Boolean = False
        Dim b1 As Boolean = False
        If SubUnitType1 = "Sash Only" And SubUnitType = "Top" Then
            t1 = True
        ElseIf SubUnitType1 = "Sash Only" And SubUnitType = "Bottom" Then
            b1 = True
        End If
        Dim oRemAssembly As MultilevelBomInstruction
        ' A single RemoveAssembly instruction object is shared by every part tagged below. Its
        ' value is a fixed marker string.
        oRemAssembly = New MultilevelBomInstruction("RemoveAssembly", "#$%&%")

        'Checking if we need to remove the assembly from each part or not.
        If (SubUnitType1 = "Complete Unit") Or _
            ((t1 = True) And (oAssembly.Name = "Sash - Top")) Or _
            ((b1 = True) And (oAssembly.Name = "Sash - Bottom")) Or _
            ((SubUnitType1 = "Sash Only") And (SubUnitType = "All")) Or _
            (WindowProductName.Contains("Sash Set")) Then

            ' The split runs for a complete unit, for the flagged top or bottom sash, for a
            ' sash-only order covering all sashes, or for any product name containing "Sash Set".
            ' For example, Unit Type "Sash Only" with Sub Unit Type "Top" splits "Sash - Top" and
            ' leaves "Sash - Bottom" as built.
            Dim oSashCutPartsAssembly As MultilevelBom = New MultilevelBom("Sash Cut Parts", 1)
            Dim oGlazingBeadAssembly As MultilevelBom = New MultilevelBom("Glazing Bead", 1)

            Dim oRebarAssembly As MultilevelBom = New MultilevelBom("Rebar", 1)
            Dim oOriginalCutPart As MultilevelBomPart
            Dim oNewCutPart As MultilevelBomPart


            '-----Copy the cut parts from the sash assembly into Sash Cut Parts assembly list
            For Each oOriginalCutPart In oAssembly.Parts
                ' Parts are chosen by substring of Description. "Bead" matches any description
                ' containing "Glazing Bead", "Glazing Bead Receptor" or "Glazing Bead Cover", and
                ' "Interlock" also matches "Interlock Receptor". Each match is copied into Sash
                ' Cut Parts, and the original stays in oAssembly tagged with RemoveAssembly.
                If (oOriginalCutPart.Description.Contains("CheckRail") _
                        Or oOriginalCutPart.Description.Contains("Glass Shim") _
                        Or oOriginalCutPart.Description.Contains("Bead") _
                        Or oOriginalCutPart.Description.Contains("WeatherStrip") _
                        Or oOriginalCutPart.Description.Contains("Rebar") _
                        Or oOriginalCutPart.Description.Contains("Interlock") _
                        Or oOriginalCutPart.Description.Contains("Clip")) Then

                    ' A fresh part is handed to CopyBOMParts and replaced by what the call
                    ' returns. That returned part, not the original, is what goes into the new
                    ' assembly.
                    oNewCutPart = New MultilevelBomPart()

                    oNewCutPart = CopyBOMParts(oNewCutPart, oOriginalCutPart)
                    oSashCutPartsAssembly.Parts.Add(oNewCutPart)
                    oOriginalCutPart.Instructions.Add(oRemAssembly)

                    ' Only interlock (MW012) and interlock receptor (MW030) copies receive
                    ' BOM_AddAssemblyForPart at this stage.
                    If oNewCutPart.ID = "MW012" Or oNewCutPart.ID = "MW030" Then
                        oNewCutPart.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                    End If
                End If
            Next

            ' The cut-parts assembly is attached only when something matched. It inherits the
            ' parent's "Is Subunit Included" value when that instruction exists, and the indexer
            ' result is checked for Nothing before .Value is read.
            If oSashCutPartsAssembly.Parts.Count > 0 Then
                oAssembly.Add(oSashCutPartsAssembly)
                If Not oAssembly.Instructions("Is Subunit Included") Is Nothing Then
                    AddNewAssembyInstruction(oSashCutPartsAssembly, "Is Subunit Included", oAssembly.Instructions("Is Subunit Included").Value)
                End If
            End If
            '--------------Rebar Assembly 
            For Each BOMPartSash As MultilevelBomPart In oAssembly.Parts
                If BOMPartSash.Description.Contains("Rebar") Then
                    For Each BOMPart_CPart As MultilevelBomPart In oSashCutPartsAssembly.Parts
                        If BOMPart_CPart.Description.Contains("Rebar") Then
                            BOMPart_FL = New MultilevelBomPart()
                            BOMPart_FL = CopyBOMParts(BOMPart_FL, BOMPart_CPart)
                            oRebarAssembly.Parts.Add(BOMPart_FL)
                            BOMPart_CPart.Instructions.Add(oRemAssembly)
                        End If
                    Next
                    Exit For
                End If
            Next
            If oRebarAssembly.Parts.Count > 0 Then
                oSashCutPartsAssembly.Add(oRebarAssembly)
            End If
            '------------Glazing Bead Assembly
            Dim oGlazingBead_CPartAssembly As MultilevelBom = New MultilevelBom("Glazing Bead", 1)
            ' Every child loop below reads Sash Cut Parts, so when nothing matched earlier, no
            ' child gets parts or is attached. The glazing bead child takes covers by description
            ' and beads by ID MW040. It tags the cut-part entry for removal and flags the copy
            ' with BOM_AddAssemblyForPart.
            For Each BOMPart_CPart As MultilevelBomPart In oSashCutPartsAssembly.Parts
                If BOMPart_CPart.Description.Contains("Glazing Bead Cover") Or (BOMPart_CPart.ID = "MW040") Then
                    BOMPart_GB1 = New MultilevelBomPart()
                    BOMPart_GB1 = CopyBOMParts(BOMPart_GB1, BOMPart_CPart)
                    oGlazingBead_CPartAssembly.Parts.Add(BOMPart_GB1)
                    BOMPart_CPart.Instructions.Add(oRemAssembly)
                    BOMPart_GB1.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                End If
            Next
            ' This "Is Subunit Included" value comes from Sash Cut Parts, which only has it if it
            ' was copied from oAssembly above.
            If oGlazingBead_CPartAssembly.Parts.Count > 0 Then
                oSashCutPartsAssembly.Add(oGlazingBead_CPartAssembly)
                If Not oSashCutPartsAssembly.Instructions("Is Subunit Included") Is Nothing Then
                    AddNewAssembyInstruction(oGlazingBead_CPartAssembly, "Is Subunit Included", oSashCutPartsAssembly.Instructions("Is Subunit Included").Value)
                End If
            End If
            '------------Glazing Bead Receptor get and remove assembly for receptor also
            Dim oGlazingBeadReceptor As MultilevelBom = New MultilevelBom("Glazing Bead Receptor", 1)
            ' Receptors get their own child assembly following the same copy, tag and flag pattern
            ' as the glazing beads.
            For Each BOMPart_CPart As MultilevelBomPart In oSashCutPartsAssembly.Parts
                If BOMPart_CPart.Description.Contains("Glazing Bead Receptor") Then
                    BOMPart_FL1 = New MultilevelBomPart()
                    BOMPart_FL1 = CopyBOMParts(BOMPart_FL1, BOMPart_CPart)
                    oGlazingBeadReceptor.Parts.Add(BOMPart_FL1)
                    BOMPart_CPart.Instructions.Add(oRemAssembly)
                    BOMPart_FL1.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                End If
            Next
            If oGlazingBeadReceptor.Parts.Count > 0 Then
                oSashCutPartsAssembly.Add(oGlazingBeadReceptor)
                If Not oSashCutPartsAssembly.Instructions("Is Subunit Included") Is Nothing Then
                    AddNewAssembyInstruction(oGlazingBeadReceptor, "Is Subunit Included", oSashCutPartsAssembly.Instructions("Is Subunit Included").Value)
                End If
            End If

            ' Sash clips get their own child as well. Unlike the bead and receptor children, it
            ' receives no "Is Subunit Included" value.
            Dim oSashClipAssembly As MultilevelBom = New MultilevelBom("Sash Clip", 1)
            For Each BOMPart_CPart As MultilevelBomPart In oSashCutPartsAssembly.Parts
                If BOMPart_CPart.Description.Contains("Sash Clip") Then
                    BOMPart_FL1 = New MultilevelBomPart()
                    BOMPart_FL1 = CopyBOMParts(BOMPart_FL1, BOMPart_CPart)
                    oSashClipAssembly.Parts.Add(BOMPart_FL1)
                    BOMPart_CPart.Instructions.Add(oRemAssembly)
                    BOMPart_FL1.Instructions.Add(New MultilevelBomInstruction("BOM_AddAssemblyForPart", "True"))
                End If
            Next
            If oSashClipAssembly.Parts.Count > 0 Then
                oSashCutPartsAssembly.Add(oSashClipAssembly)
            End If

        End If
    End Sub

End Class
