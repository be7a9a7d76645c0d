' Builds a fixed test bill of materials on a VSACommon, and splits frame parts for wide folding
' doors, as private methods of the partial BillOfMaterials class. CreateTestBOMforBradedor first
' tags existing parts and window sub-assemblies with one shared "RemoveAssembly" instruction. It
' then runs the part-list and assembly filters over the top-level and window BOMs. Finally it
' appends hard-coded profile assemblies, with cut lengths and route codes, to the casing BOMs, and
' adds Frame, Sash and Screen assemblies to every window BOM. SpliceFoldingDoorFrameParts stops
' when the first window set's overall frame width is 146 or less; otherwise it passes the frame,
' sill and top-level BOMs to SpliceFoldingDoorFrameParts_DivideAndAddNewParst. Both methods change
' the BOM trees held by the VSACommon in place and return nothing.
Imports ZALDETIA.DataLayer
Imports TormeVex
Imports ZALDETIA.CommonObject
Imports System.Data.SqlClient
Imports ZALDETIA.RoutingDataLayer
Imports WeltaRia.CommonLibrary

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Works in four passes over Common, and their order matters: it tags first, then filters, then
    ''' extends the casing BOMs, then builds the window assemblies. Because filtering runs before
    ''' anything is created, none of the test assemblies built in the last two passes are tagged or
    ''' filtered.
    ''' </summary>
    Private Sub CreateTestBOMforBradedor(ByVal Common As VSACommon)
        Dim i As Integer
        Dim WindowList As MultilevelBomPartList
        ' One instance is created here and added to every part and sub-assembly below, rather than
        ' one per target; its value string is passed as it stands.
        Dim sv As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")

        ' Each top-level BOM's parts are tagged before FilterMultiLevelBOMPartList receives the
        ' same list, so the filter sees every part already carrying the instruction. An empty
        ' Parts list gets no tags but is still passed to the filter.
        For i = 0 To Common.MultiLevelBOM.Count - 1
            WindowList = Common.MultiLevelBOM(i).Parts
            For Each Part As MultilevelBomPart In WindowList
                Part.Instructions.Add(sv)
            Next

            FilterMultiLevelBOMPartList(WindowList)
        Next

        ' Only the children and grandchildren of each window BOM receive the instruction; the
        ' window BOM at MultiLevelBOM(j) itself is not tagged here.
        For i = 0 To Common.Windows.Count - 1
            For j = 0 To Common.Windows(i).MultiLevelBOM.Count - 1
                For Each sub_bom As MultilevelBom In Common.Windows(i).MultiLevelBOM(j)
                    sub_bom.Instructions.Add(sv)
                    For Each sub_sub_bom As MultilevelBom In sub_bom
                        sub_sub_bom.Instructions.Add(sv)
                    Next
                Next
            Next
        Next

        ' Assembly filtering starts only after all tagging is finished, with the top-level BOMs
        ' first.
        For i = 0 To Common.MultiLevelBOM.Count - 1
            AFilterBOMAssemblies(Common.MultiLevelBOM(i))
        Next

        For i = 0 To Common.Windows.Count - 1
            For j = 0 To Common.Windows(i).MultiLevelBOM.Count - 1
                For Each asmb As MultilevelBom In Common.Windows(i).MultiLevelBOM(j)
                    AFilterBOMAssemblies(asmb)
                Next
                AFilterBOMAssemblies(Common.Windows(i).MultiLevelBOM(j))
            Next
        Next


        ' Only BOMs whose name matches "Exterior Casing/Accessories" or "Interior
        ' Casing/Accessories" exactly are extended; BOMs with any other name are left as they are.
        For k = 0 To Common.MultiLevelBOM.Count - 1
            Dim bom As MultilevelBom = Common.MultiLevelBOM(k)
            If bom.Name = "Exterior Casing/Accessories" Then
                Dim extCase2802BOM As New MultilevelBom
                ' CopyBOMAssemblies receives the empty new BOM and the casing BOM as its source.
                ' Its return value replaces the local, so every later line works on the returned
                ' object, and the name is overwritten right after.
                extCase2802BOM = CopyBOMAssemblies(extCase2802BOM, bom, True, True)
                extCase2802BOM.Name = "2802"

                ' Every part gets a description plus a Cut Length and a Profile instruction, with
                ' the Profile matching the assembly name. A doubled quote inside a VB string is
                ' one quote character, so "38 1/2""" yields the text 38 1/2".
                Dim extCase2802HeadPart As New MultilevelBomPart("2802H", 1)
                extCase2802HeadPart.Description = "Standard Brickmould Head"
                Dim extCase2802HeadCutLength As New MultilevelBomInstruction("Cut Length", "38 1/2""")
                extCase2802HeadPart.Instructions.Add(extCase2802HeadCutLength)
                Dim extCase2802HeadProfile As New MultilevelBomInstruction("Profile", "2802")
                extCase2802HeadPart.Instructions.Add(extCase2802HeadProfile)
                extCase2802BOM.Parts.Add(extCase2802HeadPart)

                ' The left and right sides share the part name 2802S and differ only in
                ' description; both are cut at 74".
                Dim extCase2802LeftPart As New MultilevelBomPart("2802S", 1)
                extCase2802LeftPart.Description = "Standard Brickmould Left Side "
                Dim extCase2802LeftCutLength As New MultilevelBomInstruction("Cut Length", "74""")
                extCase2802LeftPart.Instructions.Add(extCase2802LeftCutLength)
                Dim extCase2802LeftProfile As New MultilevelBomInstruction("Profile", "2802")
                extCase2802LeftPart.Instructions.Add(extCase2802LeftProfile)
                extCase2802BOM.Parts.Add(extCase2802LeftPart)

                Dim extCase2802RightPart As New MultilevelBomPart("2802S", 1)
                extCase2802RightPart.Description = "Standard Brickmould Right Side"
                Dim extCase2802RightCutLength As New MultilevelBomInstruction("Cut Length", "74""")
                extCase2802RightPart.Instructions.Add(extCase2802RightCutLength)
                Dim extCase2802RightProfile As New MultilevelBomInstruction("Profile", "2802")
                extCase2802RightPart.Instructions.Add(extCase2802RightProfile)
                extCase2802BOM.Parts.Add(extCase2802RightPart)

                ' The new child is attached to the casing BOM before its Value and routing are
                ' set.
                bom.Add(extCase2802BOM)
                extCase2802BOM.Value = 1

                ' Route codes are appended to the Routing list read from the child; 2802 gets
                ' "Moulder 1 - Test RC" with 50.
                Dim routing As ArrayList = extCase2802BOM.Routing
                CSSharedFunctions.BOM_AddRouteCodes(routing, "Moulder 1 - Test RC", 50, 0, 0)

                ' The second exterior child is copied from the same casing BOM, which by now
                ' already holds the 2802 child.
                Dim extCase2857BOM As New MultilevelBom
                extCase2857BOM = CopyBOMAssemblies(extCase2857BOM, bom, True, True)
                extCase2857BOM.Name = "2857"

                Dim extCase2857Part As New MultilevelBomPart("2857", 1)
                extCase2857Part.Description = "Standard Sill Nosing"
                Dim extCase2857CutLength As New MultilevelBomInstruction("Cut Length", "38 1/2""")
                extCase2857Part.Instructions.Add(extCase2857CutLength)
                Dim extCase2857Profile As New MultilevelBomInstruction("Profile", "2857")
                extCase2857Part.Instructions.Add(extCase2857Profile)
                extCase2857BOM.Parts.Add(extCase2857Part)

                bom.Add(extCase2857BOM)
                extCase2857BOM.Value = 1

                Dim extCase2857Routing As ArrayList = extCase2857BOM.Routing
                CSSharedFunctions.BOM_AddRouteCodes(extCase2857Routing, "Moulder 2 - Test RC", 51, 0, 0)

            ElseIf bom.Name = "Interior Casing/Accessories" Then
                ' Despite the variable name, this assembly is named "4004". It holds four 4004
                ' parts: head and sill at 38 1/2", sides at 74".
                Dim int4456BOM As New MultilevelBom
                int4456BOM = CopyBOMAssemblies(int4456BOM, bom, True, True)
                int4456BOM.Name = "4004"

                Dim int4004HeadPart As New MultilevelBomPart("4004", 1)
                int4004HeadPart.Description = "Extension Jamb 3 1/16"" Head"
                Dim int4004HeadCutLength As New MultilevelBomInstruction("Cut Length", "38 1/2""")
                int4004HeadPart.Instructions.Add(int4004HeadCutLength)
                Dim int4004HeadProfile As New MultilevelBomInstruction("Profile", "4004")
                int4004HeadPart.Instructions.Add(int4004HeadProfile)
                int4456BOM.Parts.Add(int4004HeadPart)

                Dim int4004LeftPart As New MultilevelBomPart("4004", 1)
                int4004LeftPart.Description = "Extension Jamb 3 1/16"" Left Side "
                Dim int4004LeftCutLength As New MultilevelBomInstruction("Cut Length", "74""")
                int4004LeftPart.Instructions.Add(int4004LeftCutLength)
                Dim int4004LeftProfile As New MultilevelBomInstruction("Profile", "4004")
                int4004LeftPart.Instructions.Add(int4004LeftProfile)
                int4456BOM.Parts.Add(int4004LeftPart)

                Dim int4004RightPart As New MultilevelBomPart("4004", 1)
                int4004RightPart.Description = "Extension Jamb 3 1/16"" Right Side"
                Dim int4004RightCutLength As New MultilevelBomInstruction("Cut Length", "74""")
                int4004RightPart.Instructions.Add(int4004RightCutLength)
                Dim int4004RightProfile As New MultilevelBomInstruction("Profile", "4004")
                int4004RightPart.Instructions.Add(int4004RightProfile)
                int4456BOM.Parts.Add(int4004RightPart)

                Dim int4004SillPart As New MultilevelBomPart("4004", 1)
                int4004SillPart.Description = "Extension Jamb 3 1/16"" Sill"
                Dim int4004SillCutLength As New MultilevelBomInstruction("Cut Length", "38 1/2""")
                int4004SillPart.Instructions.Add(int4004SillCutLength)
                Dim int4004SillProfile As New MultilevelBomInstruction("Profile", "4004")
                int4004SillPart.Instructions.Add(int4004SillProfile)
                int4456BOM.Parts.Add(int4004SillPart)
                bom.Add(int4456BOM)
                int4456BOM.Value = 1

                Dim int4004Routing As ArrayList = int4456BOM.Routing
                ' The interior assembly gets a single route code, unlike several frame and sash
                ' assemblies below that get a moulder and a tenoner.
                CSSharedFunctions.BOM_AddRouteCodes(int4004Routing, "Jenkins - Test RC", 49, 0, 0)

            End If


        Next
        ' Runs once per window BOM and builds fresh containers each time; a window whose
        ' MultiLevelBOM is empty gets no new assemblies.
        For i = 0 To Common.Windows.Count - 1
            For k = 0 To Common.Windows(i).MultiLevelBOM.Count - 1

                Dim frameBOM As New MultilevelBom("Frame", 1)
                ' All four containers take their Instructions from the window BOM they will be
                ' attached to.
                frameBOM.Instructions = Common.Windows(i).MultiLevelBOM(k).Instructions

                Dim sashBOM As New MultilevelBom("Sash", 1)
                sashBOM.Instructions = Common.Windows(i).MultiLevelBOM(k).Instructions

                Dim screenBOM As New MultilevelBom("Screen", 1)
                screenBOM.Instructions = Common.Windows(i).MultiLevelBOM(k).Instructions

                Dim glassBOM As New MultilevelBom("Glass", 1)
                glassBOM.Instructions = Common.Windows(i).MultiLevelBOM(k).Instructions


                '....START OF FRAME


                Dim frame2002BOM As New MultilevelBom
                ' The frame children are copied from frameBOM, which gains a child after each
                ' copy, so each later copy starts from a frameBOM that already holds the earlier
                ' children.
                frame2002BOM = CopyBOMAssemblies(frame2002BOM, frameBOM, True, True)
                frame2002BOM.Name = "2002"

                ' Frame pieces use 36" heads and 72" sides, shorter than the casing (38 1/2" and
                ' 74") and sash pieces.
                Dim frameHeadPart As New MultilevelBomPart("2002H", 1)
                frameHeadPart.Description = "Frame Head"
                Dim frameHeadCutLength As New MultilevelBomInstruction("Cut Length", "36""")
                frameHeadPart.Instructions.Add(frameHeadCutLength)
                Dim frameHeadProfile As New MultilevelBomInstruction("Profile", "2002")
                frameHeadPart.Instructions.Add(frameHeadProfile)
                frame2002BOM.Parts.Add(frameHeadPart)

                Dim frameLeftPart As New MultilevelBomPart("2002S", 1)
                frameLeftPart.Description = "Frame Left Side "
                Dim frameLeftCutLength As New MultilevelBomInstruction("Cut Length", "72""")
                frameLeftPart.Instructions.Add(frameLeftCutLength)
                Dim frameLeftProfile As New MultilevelBomInstruction("Profile", "2002")
                frameLeftPart.Instructions.Add(frameLeftProfile)
                frame2002BOM.Parts.Add(frameLeftPart)

                Dim frameRightPart As New MultilevelBomPart("2002S", 1)
                frameRightPart.Description = "Frame Right Side"
                Dim frameRightCutLength As New MultilevelBomInstruction("Cut Length", "72""")
                frameRightPart.Instructions.Add(frameRightCutLength)
                Dim frameRightProfile As New MultilevelBomInstruction("Profile", "2002")
                frameRightPart.Instructions.Add(frameRightProfile)
                frame2002BOM.Parts.Add(frameRightPart)
                frameBOM.Add(frame2002BOM)
                frame2002BOM.Value = 1

                Dim frame2002Routing As ArrayList = frame2002BOM.Routing
                CSSharedFunctions.BOM_AddRouteCodes(frame2002Routing, "Moulder 3 - Test RC", 52, 0, 0)


                Dim frame2011BOM As New MultilevelBom
                frame2011BOM = CopyBOMAssemblies(frame2011BOM, frameBOM, True, True)
                frame2011BOM.Name = "2011"

                ' The sill is one 2011 part with a single 36" length.
                Dim frame2011Part As New MultilevelBomPart("2011", 1)
                frame2011Part.Description = "Frame Sill"
                Dim frame2011CutLength As New MultilevelBomInstruction("Cut Length", "36""")
                frame2011Part.Instructions.Add(frame2011CutLength)
                Dim frame2011Profile As New MultilevelBomInstruction("Profile", "2011")
                frame2011Part.Instructions.Add(frame2011Profile)
                frame2011BOM.Parts.Add(frame2011Part)
                frameBOM.Add(frame2011BOM)
                frame2011BOM.Value = 1

                Dim frame2011Routing As ArrayList = frame2011BOM.Routing
                CSSharedFunctions.BOM_AddRouteCodes(frame2011Routing, "Moulder 4 - Test RC", 53, 0, 0)

                Dim frame4058BOM As New MultilevelBom
                frame4058BOM = CopyBOMAssemblies(frame4058BOM, frameBOM, True, True)
                frame4058BOM.Name = "4058"

                ' The stop assembly follows the frame head-and-sides pattern under profile 4058,
                ' with H and S part names.
                Dim StopHeadPart As New MultilevelBomPart("4058H", 1)
                StopHeadPart.Description = "Stop Head"
                Dim StopHeadCutLength As New MultilevelBomInstruction("Cut Length", "36""")
                StopHeadPart.Instructions.Add(StopHeadCutLength)
                Dim StopHeadProfile As New MultilevelBomInstruction("Profile", "4058")
                StopHeadPart.Instructions.Add(StopHeadProfile)
                frame4058BOM.Parts.Add(StopHeadPart)

                Dim StopLeftPart As New MultilevelBomPart("4058S", 1)
                StopLeftPart.Description = "Stop Left Side "
                Dim StopLeftCutLength As New MultilevelBomInstruction("Cut Length", "72""")
                StopLeftPart.Instructions.Add(StopLeftCutLength)
                Dim StopLeftProfile As New MultilevelBomInstruction("Profile", "4058")
                StopLeftPart.Instructions.Add(StopLeftProfile)
                frame4058BOM.Parts.Add(StopLeftPart)

                Dim StopRightPart As New MultilevelBomPart("4058S", 1)
                StopRightPart.Description = "Stop Right Side"
                Dim StopRightCutLength As New MultilevelBomInstruction("Cut Length", "72""")
                StopRightPart.Instructions.Add(frameRightCutLength)
                Dim StopRightProfile As New MultilevelBomInstruction("Profile", "4058")
                StopRightPart.Instructions.Add(StopRightProfile)
                frame4058BOM.Parts.Add(StopRightPart)
                frameBOM.Add(frame4058BOM)
                frame4058BOM.Value = 1

                Dim frame4058Routing As ArrayList = frame4058BOM.Routing
                ' Two route codes are added to the stop routing in this order: moulder 54, then
                ' tenoner 59.
                CSSharedFunctions.BOM_AddRouteCodes(frame4058Routing, "Moulder 7 - Test RC", 54, 0, 0)
                CSSharedFunctions.BOM_AddRouteCodes(frame4058Routing, "Tenoner C - Test RC", 59, 0, 0)

                Dim frame4058_2BOM As New MultilevelBom
                frame4058_2BOM = CopyBOMAssemblies(frame4058_2BOM, frameBOM, True, True)
                frame4058_2BOM.Name = "4056"

                ' The 4056 assembly has a single "Operator Cover LH" part at 36".
                Dim op2Part As New MultilevelBomPart("4056", 1)
                op2Part.Description = "Operator Cover LH"
                Dim op2CutLength As New MultilevelBomInstruction("Cut Length", "36""")
                op2Part.Instructions.Add(op2CutLength)
                Dim op2Profile As New MultilevelBomInstruction("Profile", "4056")
                op2Part.Instructions.Add(op2Profile)
                frame4058_2BOM.Parts.Add(op2Part)
                frameBOM.Add(frame4058_2BOM)
                ' frameBOM joins the window BOM here, after all four frame children are in it but
                ' before the 4056 child's Value and routing are set.
                Common.Windows(i).MultiLevelBOM(k).Add(frameBOM)
                frame4058_2BOM.Value = 1

                Dim frame4058_2Routing As ArrayList = frame4058_2BOM.Routing
                CSSharedFunctions.BOM_AddRouteCodes(frame4058_2Routing, "Moulder 8 - Test RC", 55, 0, 0)
                CSSharedFunctions.BOM_AddRouteCodes(frame4058_2Routing, "Tenoner D - Test RC", 60, 0, 0)


                '...START OF SASH

                Dim sash1000BOM As New MultilevelBom
                ' The sash assembly is copied from sashBOM, which has no children yet at this
                ' point.
                sash1000BOM = CopyBOMAssemblies(sash1000BOM, sashBOM, True, True)
                sash1000BOM.Name = "1000"

                Dim sashHeadPart As New MultilevelBomPart("1000R", 1)
                sashHeadPart.Description = "Rail Head"
                Dim sashHeadCutLength As New MultilevelBomInstruction("Cut Length", "38 1/2""")
                sashHeadPart.Instructions.Add(sashHeadCutLength)
                Dim sashHeadProfile As New MultilevelBomInstruction("Profile", "1000")
                sashHeadPart.Instructions.Add(sashHeadProfile)
                sash1000BOM.Parts.Add(sashHeadPart)

                Dim sashLeftPart As New MultilevelBomPart("1000S", 1)
                sashLeftPart.Description = "Stile Left"
                Dim sashLeftCutLength As New MultilevelBomInstruction("Cut Length", "74""")
                sashLeftPart.Instructions.Add(sashLeftCutLength)
                Dim sashLeftProfile As New MultilevelBomInstruction("Profile", "1000")
                sashLeftPart.Instructions.Add(sashLeftProfile)
                sash1000BOM.Parts.Add(sashLeftPart)

                Dim sashRightPart As New MultilevelBomPart("1000S", 1)
                sashRightPart.Description = "Stile Right"
                Dim sashRightCutLength As New MultilevelBomInstruction("Cut Length", "74""")
                sashRightPart.Instructions.Add(sashRightCutLength)
                Dim sashRightProfile As New MultilevelBomInstruction("Profile", "1000")
                sashRightPart.Instructions.Add(sashRightProfile)
                sash1000BOM.Parts.Add(sashRightPart)

                ' The bottom rail reuses the part name 1000R from the head rail, and only the
                ' description tells them apart.
                Dim sashSillPart As New MultilevelBomPart("1000R", 1)
                sashSillPart.Description = "Rail Sill"
                Dim sashSillCutLength As New MultilevelBomInstruction("Cut Length", "38 1/2""")
                sashSillPart.Instructions.Add(sashSillCutLength)
                Dim sashSillProfile As New MultilevelBomInstruction("Profile", "1000")
                sashSillPart.Instructions.Add(sashSillProfile)
                sash1000BOM.Parts.Add(sashSillPart)

                sashBOM.Add(sash1000BOM)
                sash1000BOM.Value = 1

                Dim sash1000Routing As ArrayList = sash1000BOM.Routing
                CSSharedFunctions.BOM_AddRouteCodes(sash1000Routing, "Moulder 9 - Test RC", 56, 0, 0)
                CSSharedFunctions.BOM_AddRouteCodes(sash1000Routing, "Tenoner A - Test RC", 57, 0, 0)


                Dim sash1006BOM As New MultilevelBom
                sash1006BOM = CopyBOMAssemblies(sash1006BOM, sashBOM, True, True)
                sash1006BOM.Name = "1006"

                ' The glazing bead uses part name 1006 for all four pieces, matching the rail and
                ' stile lengths of the 1000 assembly.
                Dim sashGBHeadPart As New MultilevelBomPart("1006", 1)
                sashGBHeadPart.Description = "Glazing Bead Head"
                Dim sashGBHeadCutLength As New MultilevelBomInstruction("Cut Length", "38 1/2""")
                sashGBHeadPart.Instructions.Add(sashGBHeadCutLength)
                Dim sashGBHeadProfile As New MultilevelBomInstruction("Profile", "1006")
                sashGBHeadPart.Instructions.Add(sashGBHeadProfile)
                sash1006BOM.Parts.Add(sashGBHeadPart)

                Dim sashGBLeftPart As New MultilevelBomPart("1006", 1)
                sashGBLeftPart.Description = "Glazing Bead Left"
                Dim sashGBLeftCutLength As New MultilevelBomInstruction("Cut Length", "74""")
                sashGBLeftPart.Instructions.Add(sashGBLeftCutLength)
                Dim sashGBLeftProfile As New MultilevelBomInstruction("Profile", "1006")
                sashGBLeftPart.Instructions.Add(sashGBLeftProfile)
                sash1006BOM.Parts.Add(sashGBLeftPart)

                Dim sashGBRightPart As New MultilevelBomPart("1006", 1)
                sashGBRightPart.Description = "Glazing Bead Right"
                Dim sashGBRightCutLength As New MultilevelBomInstruction("Cut Length", "74""")
                sashGBRightPart.Instructions.Add(sashGBRightCutLength)
                Dim sashGBRightProfile As New MultilevelBomInstruction("Profile", "1006")
                sashGBRightPart.Instructions.Add(sashGBRightProfile)
                sash1006BOM.Parts.Add(sashGBRightPart)

                Dim sashGBSillPart As New MultilevelBomPart("1006", 1)
                sashGBSillPart.Description = "Glazing Bead Sill"
                Dim sashGBSillCutLength As New MultilevelBomInstruction("Cut Length", "38 1/2""")
                sashGBSillPart.Instructions.Add(sashGBSillCutLength)
                Dim sashGBSillProfile As New MultilevelBomInstruction("Profile", "1006")
                sashGBSillPart.Instructions.Add(sashGBSillProfile)
                sash1006BOM.Parts.Add(sashGBSillPart)

                sashBOM.Add(sash1006BOM)
                sash1006BOM.Value = 1

                Dim sash1006Routing As ArrayList = sash1006BOM.Routing
                ' "Moulder 2 - Test RC" with 51 matches the code given to the exterior 2857
                ' assembly, followed here by a bead tenoner code.
                CSSharedFunctions.BOM_AddRouteCodes(sash1006Routing, "Moulder 2 - Test RC", 51, 0, 0)
                CSSharedFunctions.BOM_AddRouteCodes(sash1006Routing, "Bead Tenoner - Test RC", 47, 0, 0)


                '...START OF GLASS

                Dim clearGlassPart As New MultilevelBomPart("Glass", 1)
                ' The glass part gets a description only: no cut length, profile or routing.
                clearGlassPart.Description = "Glass"
                glassBOM.Parts.Add(clearGlassPart)

                ' Glass is nested under the sash, not attached directly to the window BOM.
                sashBOM.Add(glassBOM)

                ' The sash is attached after glass is added, so it arrives holding 1000, 1006 and
                ' Glass.
                Common.Windows(i).MultiLevelBOM(k).Add(sashBOM)

                Dim screenPart As New MultilevelBomPart("Screen", 1)
                screenPart.Description = "Screen"
                screenBOM.Parts.Add(screenPart)

                ' Each window BOM ends up with Frame, Sash and Screen appended after its existing
                ' children, in that order.
                Common.Windows(i).MultiLevelBOM(k).Add(screenBOM)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Decides from the first window set's width whether to split frame parts, then passes each
    ''' frame, each sill under a frame, and each top-level BOM to
    ''' SpliceFoldingDoorFrameParts_DivideAndAddNewParst.
    ''' </summary>
    Private Sub SpliceFoldingDoorFrameParts(ByVal Common As VSACommon)
        ' Widths at or below this value skip all splitting.
        Dim FoldingDoorMin As Single = 146

        ' Indexing WindowSets(0) needs at least one window set. If the dimension comes back as
        ' Nothing, the width check is skipped and splitting goes ahead.
        Dim Dimension_OverallFrameWidth As Dimension = Common.WindowSets(0).Dimensions("Overall Frame Width")
        If Dimension_OverallFrameWidth IsNot Nothing Then
            ' Worked case: a width of 146 exits here, while 146.5 or 150 goes on to the loops.
            If Dimension_OverallFrameWidth.Value <= FoldingDoorMin Then Exit Sub
        End If


        For j As Integer = 0 To Common.Windows.Count - 1
            For Each CombinedOrNormalWindowBOM As MultilevelBom In Common.Windows(j).MultiLevelBOM
                For Each FrameBOM As MultilevelBom In CombinedOrNormalWindowBOM
                    ' A substring match, so names such as "Frame" or "Main Frame" qualify.
                    ' String.Contains compares case-sensitively, so "frame" in lowercase does not.
                    If FrameBOM.Name.Contains("Frame") Then
                        ' The frame is processed before its sills, so the Sill loop below walks
                        ' frame children as they stand after that call.
                        SpliceFoldingDoorFrameParts_DivideAndAddNewParst(Common, FrameBOM)
                        For Each SillBOM As MultilevelBom In FrameBOM
                            ' Only direct children of the frame named exactly "Sill" are passed
                            ' on; deeper levels are not visited.
                            If SillBOM.Name = "Sill" Then
                                SpliceFoldingDoorFrameParts_DivideAndAddNewParst(Common, SillBOM)
                            End If
                        Next
                    End If
                Next
            Next
        Next

        ' Every top-level BOM is passed to the helper, whatever its name.
        For k As Integer = 0 To Common.MultiLevelBOM.Count - 1
            Dim BOM As MultilevelBom = Common.MultiLevelBOM(k)
            SpliceFoldingDoorFrameParts_DivideAndAddNewParst(Common, BOM)
        Next
    End Sub

End Class
