' Runs after the base class has calculated the common BOM, and reshapes that BOM for the whole
' unit. It first sets category codes, then uses the first window to decide whether the main BOM
' pass runs at all. Stand-alone items go to dedicated builders that finish and exit early. Full
' units go through local helpers and library class functions, which add wrapping, hardware, frame,
' routing, screen and glass content; each of those library functions receives one shared parameter
' array holding the common object. The common BOM and each window's BOM are then spliced, tagged
' and filtered, with the vinyl flag from the first window splitting most steps into vinyl and wood
' branches. Every path that does not exit early ends with warehouse locations, planning routing,
' assembly instructions, final filtering, configuration options and part checks, and empty window
' BOM collections are set to Nothing.
Imports System.Data.OleDb
Imports System.Math
Imports VB = Microsoft.VisualBasic

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials


    ''' <summary>
    ''' Almost every decision reads common.Windows(0) before checking anything, so the method
    ''' assumes the common object holds at least one window.
    ''' </summary>
    Public Overrides Sub CSAfterCommonBOMCalculated(ByVal common As AVSACommon)
        ' The base implementation runs first, so the common BOM already holds the generated
        ' content that the rest of this method edits, splices and filters.
        MyBase.CSAfterCommonBOMCalculated(common)

#Region "Common Category Code Filtering"
        ' Category codes are set before any early exit, so every path sees them, including the
        ' stand-alone part builders.
        SetCommonCategoryCode(common)
#End Region


#Region "Windows BOM Filtering Section"

        'Added to fix Other Shape BOM Issue
        Dim blnOtherShape As Boolean
        ' Holds the first window's Unit Type answer. Later it is compared with "Component Part
        ' Kit" to skip the additional-lines BOM and to force unit assembly filtering.
        Dim strUnit As String
        Dim strUserName As String
        Dim blnRunBillOfMaterialsClass As Boolean
        ' Read once from the first window. It gates the direct-ship hardware step that follows the
        ' hardware library call.
        Dim blnHoppeDirectShip As Boolean
        ' When True, the dispatch below deliberately matches glass parts with an empty branch, so
        ' they fall through into the full unit pipeline instead of a dedicated builder.
        Dim blnIsStandAlonePartsGlass As Boolean

        ' Starts from the first window's run-BOM check. If this flag ends up False, the loop below
        ' scans every window and any single passing window turns the pass on.
        blnRunBillOfMaterialsClass = CC_RunBOM(common.Windows(0))


        'These two lines of code override the blnRunBillOfMaterials variable created above.
        blnRunBillOfMaterialsClass = True
        If blnRunBillOfMaterialsClass = False Then
            For Each win As AWindow In common.Windows
                If CC_RunBOM(win) = True Then
                    blnRunBillOfMaterialsClass = True
                End If
            Next
        End If

#Region "No Parts, Field Service Only"

        ' The exact text "No Parts, Field Service Only" switches off the whole BOM-building block.
        ' Only the closing steps at the end of the method then run.
        Dim strFieldService As String = GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Replacement Item")

        If strFieldService = "No Parts, Field Service Only" Then
            blnRunBillOfMaterialsClass = False
        End If

#End Region

        ' Product-family flags, all taken from the first window only. blnPerms (vinyl) chooses
        ' between vinyl and wood helpers throughout the method; the other flags steer individual
        ' steps further down.
        Dim blnPerms As Boolean
        Dim blnForgentPerms As Boolean
        Dim blnFSCSlidingDoorPerms As Boolean
        Dim blnFSCSlidingDoorTransomPerms As Boolean
        Dim blnVivantePerms As Boolean

        blnPerms = CC_IsVinyl(common.Windows(0))
        blnForgentPerms = CC_IsForgent(common.Windows(0))
        blnFSCSlidingDoorPerms = CC_IsFSCSlidingDoor(common.Windows(0))
        blnFSCSlidingDoorTransomPerms = CC_IsFSCSlidingDoorTransom(common.Windows(0))
        blnVivantePerms = CC_IsVivante(common.Windows(0))

        strUnit = GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Unit Type")
        blnOtherShape = False
        strUserName = ""
        ' UserObject may be Nothing, in which case the user name stays empty.
        If Not UserObject Is Nothing Then
            strUserName = UserObject.UserName.ToString
        End If

        blnHoppeDirectShip = CC_IsHoppeDirectShip(common.Windows(0))

        blnIsStandAlonePartsGlass = False
        If CC_IsStandAloneComponentPartsGlass(common.Windows(0)) Then
            blnIsStandAlonePartsGlass = True
        End If

        ' Everything down to the matching End If runs only when the BOM pass is enabled. Otherwise
        ' control goes straight to the closing steps that follow this block.
        If blnRunBillOfMaterialsClass = True Then

#Region "Stand Alone Parts"

            'Temp Other Milenix Parts Windows BOM Filtering

            'Added CustomUnit to the If Statement 08012013
            If CC_IsOtherMilenixItem(common.Windows(0)) = True Or CC_IsCustomUnit(common.Windows(0)) = True Then


                'New OtherMilenixItemBOM Calculation
                If blnPerms = True Then
                    ' Vinyl and wood each have their own builder for these items. Both builders
                    ' are followed by the same warehouse-location step before the part check.
                    OtherMilenixItemBOM_Vinyl(common)
                    SetWarehouseLocationsToPerpetualInternalParts(common)
                Else
                    OtherMilenixItemBOM_Wood(common)
                    SetWarehouseLocationsToPerpetualInternalParts(common)
                End If

                ' Each early-exit branch ends with the same tail: check part values, route the
                ' common instructions assembly to the planning schedule, add assembly
                ' instructions, then Exit Sub. These branches never reach the closing steps at the
                ' end of the method, so any step added there must also be added to them to apply
                ' here.
                CheckPartValues(common)

                RouteCommonInstructionsAssemblyToPlanningSchedule(common)
                AddAssemblyInstructionsToAllCommonInstrucitonAssembliesInTheBOM(common)

                Exit Sub
            Else


                'Added to take care of Glass Parts
                If blnIsStandAlonePartsGlass = True Then
                ElseIf CC_IsEvoOperatorKit(common.Windows(0)) = True Then
                    ' Operator kits get warehouse locations before the shared tail, like the
                    ' extrusion and other-item branches.
                    EvoOperatorKitBOM(common)
                    SetWarehouseLocationsToPerpetualInternalParts(common)
                    CheckPartValues(common)

                    RouteCommonInstructionsAssemblyToPlanningSchedule(common)
                    AddAssemblyInstructionsToAllCommonInstrucitonAssembliesInTheBOM(common)

                    Exit Sub
                ElseIf CC_IsStandAloneComponentPartsWoodPart(common.Windows(0)) = True Then
                    ' Wood parts go straight from their builder to the part check, without the
                    ' warehouse-location step that the extrusion branch runs.
                    StandAloneWoodPartBOM(common)

                    CheckPartValues(common)

                    RouteCommonInstructionsAssemblyToPlanningSchedule(common)
                    AddAssemblyInstructionsToAllCommonInstrucitonAssembliesInTheBOM(common)

                    Exit Sub
                ElseIf CC_IsStandAloneComponentPartsAluminumExtrusion(common.Windows(0)) = True _
                Or CC_IsStandAloneComponentPartsVinylExtrusion(common.Windows(0)) = True Then
                    ' Aluminum and vinyl extrusions share one builder, and both get warehouse
                    ' locations before the part check.
                    StandAloneExtrusionBOM(common)

                    SetWarehouseLocationsToPerpetualInternalParts(common)

                    CheckPartValues(common)

                    RouteCommonInstructionsAssemblyToPlanningSchedule(common)
                    AddAssemblyInstructionsToAllCommonInstrucitonAssembliesInTheBOM(common)

                    Exit Sub
                ElseIf CC_IsStandAloneComponentPartsPanelInsert(common.Windows(0)) = True Then
                    ' Panel inserts, like wood parts, skip the warehouse-location step before
                    ' checking part values.
                    StandAlonePanelInsertBOM(common)
                    CheckPartValues(common)

                    RouteCommonInstructionsAssemblyToPlanningSchedule(common)
                    AddAssemblyInstructionsToAllCommonInstrucitonAssembliesInTheBOM(common)

                    Exit Sub
                    'Added to take care of Paint/Stain as its own report in the UM
                ElseIf CC_IsOtherMilenixPart(common.Windows(0)) = True _
                Or CC_IsByPartNumber(common.Windows(0)) = True _
                Or CC_IsSpecialOrderItem(common.Windows(0)) = True _
                Or CC_IsStandAloneComponentPartsPaintStain(common.Windows(0)) = True _
                Or CC_IsPartsOnly(common.Windows(0)) = True _
                Or (CC_IsStandAloneComponentParts(common.Windows(0)) = True And (CC_IsStandAloneComponentPartsWoodPart(common.Windows(0)) = False _
                And CC_IsStandAloneComponentPartsGlass(common.Windows(0)) = False _
                And CC_IsStandAloneComponentPartsScreen(common.Windows(0)) = False)) Then

                    'New OtherMilenixPartBOM Calculation
                    If blnPerms = True Then
                        ' Catch-all stand-alone branch, chosen by vinyl or wood. Screens are
                        ' excluded from its generic stand-alone test, so stand-alone screen parts
                        ' continue into the full pipeline, where the container-type step further
                        ' down handles them.
                        OtherMilenixPartBOM_Vinyl(common)
                        SetWarehouseLocationsToPerpetualInternalParts(common)

                    Else
                        OtherMilenixPartBOM_Wood(common)
                        SetWarehouseLocationsToPerpetualInternalParts(common)

                    End If


                    CheckPartValues(common)

                    RouteCommonInstructionsAssemblyToPlanningSchedule(common)

                    AddAssemblyInstructionsToAllCommonInstrucitonAssembliesInTheBOM(common)


                    Exit Sub

                ElseIf CC_IsLinealBulkParts(common.Windows(0)) = True Then
                    ' Lineal bulk parts use their own builder followed by the shared tail.
                    LinealBulkBOM(common)

                    CheckPartValues(common)

                    RouteCommonInstructionsAssemblyToPlanningSchedule(common)

                    AddAssemblyInstructionsToAllCommonInstrucitonAssembliesInTheBOM(common)

                    Exit Sub

                ElseIf CC_IsTestItem(common.Windows(0)) = True Then
                    ' Test items use their own builder followed by the shared tail.
                    TestItemBOM(common)

                    CheckPartValues(common)

                    RouteCommonInstructionsAssemblyToPlanningSchedule(common)

                    AddAssemblyInstructionsToAllCommonInstrucitonAssembliesInTheBOM(common)

                    Exit Sub
                    'Handle FC Corner Cutouts
                ElseIf CC_IsCornerSection(common.Windows(0)) = True And common.Windows(0).SeriesName = "Forgent Series" Then

                    ' Corner sections take this builder only when the first window's series name
                    ' matches this exact string. Other corner sections continue into the full
                    ' pipeline.
                    ForgentCornerSectionBOM(common)

                    CheckPartValues(common)

                    RouteCommonInstructionsAssemblyToPlanningSchedule(common)
                    AddAssemblyInstructionsToAllCommonInstrucitonAssembliesInTheBOM(common)

                    Exit Sub
                ElseIf CC_IsTabletopDisplayFromOption(common.Windows(0)) = True Then

                    ' Each link of the chain is tested with AndAlso, so a missing parent wrapping,
                    ' question group or question stops the test before the next member access. The
                    ' question must also be visible.
                    If common.Windows(0).ParentWrapping IsNot Nothing AndAlso common.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim") IsNot Nothing AndAlso common.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number") IsNot Nothing AndAlso common.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").Visible = True Then

                        Dim sStockTableToPartNumber As String

                        sStockTableToPartNumber = common.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").CurrentStringValue.ToString

                        ' An empty value or "None - Special Order" means no stock part was chosen,
                        ' and the unit falls through to the full pipeline. This exit runs the part
                        ' check and assembly instructions but not the planning-schedule routing
                        ' that the other early exits run.
                        If sStockTableToPartNumber <> "" And sStockTableToPartNumber <> "None - Special Order" Then

                            StockTableTopBOM(common)

                            CheckPartValues(common)

                            AddAssemblyInstructionsToAllCommonInstrucitonAssembliesInTheBOM(common)

                            Exit Sub

                        End If

                    End If

                End If

            End If
#End Region

            ' The full-unit pipeline starts here, with glass location instructions from the vinyl
            ' or wood helper.
            If blnPerms = True Then
                GlassLocationInstructions_Vinyl(common)
            Else
                GlassLocationInstructions_Wood(common)
            End If


            ' One-element array shared by every library class call below; each called function
            ' receives the common object as its only argument. Each call passes a number along
            ' with a class name and function name, and calls to the same class use the same number
            ' throughout this method.
            Dim PKParameters1 As Object() = New Object(0) {}
            PKParameters1(0) = common

            For Each win As AWindow In common.Windows
                ' Louver assemblies are added per window, and only for windows of this series
                ' whose PTAC Louver answer is non-empty and not "No".
                If win.SeriesName.ToString = "Teutonic Series" Then
                    Dim strPTACOption As String
                    strPTACOption = GetQuestionCurrentBackEndValue(win, "PTAC", "PTAC Louver")

                    If strPTACOption.Length > 0 And strPTACOption <> "No" Then
                        PTACLouverAssembly(win)
                    End If
                End If

                ' One other-shape window marks the whole unit. The flag then selects the
                ' other-shape BOM, skips assembly removal flagging, blocks the fake common-frame
                ' assemblies, and selects other-shape filtering at the end.
                If CC_IsOtherShape(win) Then
                    blnOtherShape = True
                End If

            Next

            ' The other-shape builder takes precedence over the first window's CC_IsVistaLuxeAL
            ' builder; at most one of the two runs.
            If blnOtherShape = True Then
                OtherShapeBOM(common)
            ElseIf CC_IsVistaLuxeAL(common.Windows(0)) = True Then
                VistaLuxeALBOM(common)
            End If

            ' The library passes run in a fixed order: wrapping, hardware, direct-ship hardware,
            ' frame and sash, then routings and assembly instructions.
            LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "CSAfterCommonBOMCalculated_Wrapping", PKParameters1)

            LibraryObject.RunPKLibraryClassFunction(1025, "BillOfMaterials_Hardware_Misc", "CSAfterCommonBOMCalculated_Hardware_Misc", PKParameters1)

            If blnHoppeDirectShip = True Then
                'Changed Window to common. It will function correctly for the common object. OrdinalPosition
                Hardware_HoppeDirectShip(common)
            End If

            LibraryObject.RunPKLibraryClassFunction(1026, "BillOfMaterials_Frame_Sash", "CSAfterCommonBOMCalculated_Frame_Sash", PKParameters1)


            LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "CSAfterCommonBOMCalculated_Routings_AssemblyInstructions", PKParameters1)

            'Must run the RunPKLibraryClassFunction code to prevent the window to be passed to the Vista Luxe screen assembies
            'And Storm Windows.
            If CC_IsVistaLuxeAL(common.Windows(0)) = False Then
                ' Units that pass CC_IsVistaLuxeAL skip screens, storm combinations and glass
                ' entirely. They rely on the builder chosen above and on the manufactured-product
                ' filtering at the end.
                LibraryObject.RunPKLibraryClassFunction(1030, "BillOfMaterials_Screens", "CSAfterCommonBOMCalculated_Screens", PKParameters1)
                LibraryObject.RunPKLibraryClassFunction(1030, "BillOfMaterials_Screens", "CSAfterCommonBOMCalculated_StormWindowCombination", PKParameters1)

                LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "CSAfterCommonBOMCalculated_Glass", PKParameters1)
            End If

            ' Runs after the glass library pass, and before splicing.
            AllocateSillReinforcementForHeavyGlass(common)

            ' Both splice permissions start as allowed. If any window in the first window's
            ' sub-mull group answers "No", that kind of splicing is turned off for the whole unit.
            ' For example, three windows where only the second says "No" to extrusion splicing
            ' give extrusions False and wood True. With no group found, both stay True.
            Dim intExtrusionParts As Boolean = True
            Dim intWoodParts As Boolean = True

            Dim smgWindows As MullHelpers.SubMullGroup
            smgWindows = MullHelpers.GetSMGFromWindow(common.Windows(0))

            If smgWindows IsNot Nothing Then

                If smgWindows.WIDs.Count > 0 Then
                    For Each aChangedWindow As AWindow In smgWindows.WIDs
                        If GetQuestionCurrentBackEndValue(aChangedWindow, "Internal Use", "When Necessary, Splice Extrusions") = "No" Then

                            intExtrusionParts = False

                        End If
                        If GetQuestionCurrentBackEndValue(aChangedWindow, "Internal Use", "When Necessary, Splice Wood Parts") = "No" Then

                            intWoodParts = False

                        End If
                    Next

                End If

            End If

            ' For stand-alone screen parts, every second-level assembly of the first window is
            ' examined if its name contains "Screen" and it has no Container Type instruction yet.
            ' Any special-order part in it makes the value "Purchased Screens"; otherwise it stays
            ' "Manufactured Screens".
            If CC_IsStandAloneComponentPartsScreen(common.Windows(0)) Then

                For Each bommultiLevel As CommonLibrary.MultilevelBom In common.Windows(0).MultiLevelBOM
                    For Each bomMultiPart As CommonLibrary.MultilevelBom In bommultiLevel
                        If bomMultiPart.Instructions("Container Type") Is Nothing Then
                            If bomMultiPart.Name.Contains("Screen") Then
                                Dim strPurchasedScreens As String = "Manufactured Screens"
                                For Each part As CommonLibrary.MultilevelBomPart In bomMultiPart.Parts
                                    If part.SpecialOrder = True Then
                                        strPurchasedScreens = "Purchased Screens"
                                    End If

                                Next

                                ' The instruction goes on the first common assembly, not on the
                                ' screen assembly being examined. It is added once for every
                                ' matching screen assembly, and the common BOM must hold at least
                                ' one assembly.
                                AddNewAssembyInstruction(common.MultiLevelBOM(0), "Container Type", strPurchasedScreens)
                            End If
                        End If
                    Next
                Next
            End If

            ' Both branches walk the common BOM with the first window, then each window's own BOM
            ' with that window, so splicing uses the window the assembly belongs to.
            If blnPerms = True Then

                For Each bommultiLevel As CommonLibrary.MultilevelBom In common.MultiLevelBOM
                    AddCutLengthRounded_Wood(bommultiLevel, common)
                    SpliceStraightParts(common, common.Windows(0), bommultiLevel, intExtrusionParts, intWoodParts)
                Next


                For Each win As AWindow In common.Windows
                    For Each bommultiLevel As CommonLibrary.MultilevelBom In win.MultiLevelBOM
                        AddCutLengthRounded_Wood(bommultiLevel, common)

                        SpliceStraightParts(common, win, bommultiLevel, intExtrusionParts, intWoodParts)

                    Next

                Next

                ' Radius geometric cut lengths are added only for vinyl, after all straight
                ' splicing is done.
                AddToRadiusGeometricCutLength_Vinyl(common)
            Else
                For Each bommultiLevel As CommonLibrary.MultilevelBom In common.MultiLevelBOM
                    ' The wood branch renames colors and splices radius aluminum extrusions before
                    ' rounding cut lengths and splicing straight parts, for common and window
                    ' assemblies alike.
                    ChangeColorNameToMatchMilenixColorCodesSPTable(common.Windows(0), bommultiLevel)
                    SpliceRadiusAluminumExtrusions(bommultiLevel)
                    AddCutLengthRounded_Wood(bommultiLevel, common)
                    SpliceStraightParts(common, common.Windows(0), bommultiLevel, intExtrusionParts, intWoodParts)
                Next


                For Each win As AWindow In common.Windows
                    For Each bommultiLevel As CommonLibrary.MultilevelBom In win.MultiLevelBOM
                        ChangeColorNameToMatchMilenixColorCodesSPTable(win, bommultiLevel)
                        SpliceRadiusAluminumExtrusions(bommultiLevel)
                        AddCutLengthRounded_Wood(bommultiLevel, common)
                        SpliceStraightParts(common, win, bommultiLevel, intExtrusionParts, intWoodParts)

                    Next

                Next


            End If


            'Reorder
            If blnPerms = True Then

                ' Vinyl post-processing runs in this order: special-order and EDI instructions,
                ' profile description and extra head jamb part, item master values, purchase-order
                ' EDI instructions, then extrusion data looked up by series.
                SpecialOrderPartInstructions(common)

                CreateEDIPartInstructions(common)
                'include assembly extras for Forgent storm window jambs,
                'for choices of either add price or 3 foot extra length.


                CreateProfileDescriptionInstruction(common)
                CreateExtraHeadJambPart(common)

                GetInstructionValuesfromItemMaster(common)

                AddEDIInstructions_FentechPO(common)

                ' The two named series use a combined lookup for part numbers and lengths. Every
                ' other vinyl series only looks up lengths.
                If common.Windows(0).SeriesName <> "Teutonic Series" And common.Windows(0).SeriesName <> "Forgent Series" Then
                    GetVinylExtrusionPartLengthsFromTrackpoint(common)
                Else
                    GetTeutonic_ForgentExtrusionPartNumbersAndLengthsFromTrackpoint(common)
                End If

                '*************************************************************************

            ElseIf blnPerms = False Then
                'GetNonExtrusionLinealPartInfo for wood panel parts.
                'Must be run after screen and storm parts for wood BOM's have been calculated.

                GetNonExtrusionLinealPartInfo(common)
                ' Wood copies the glass assembly to the sash before routing codes are assigned.
                ' Vinyl does the same copy only after that assignment.
                CopyGlassAssemblytoSash_Wood(common)

                LookupMacpacSalesOrderLineNumbers_AddInstructions(common)

            End If

            'AssignWindowRoutingCodes moved here to call after all sub assemblies are built
            LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AssignWindowRoutingCodes", PKParameters1)

            ' Runs after routing codes are assigned, for vinyl only.
            If blnPerms = True Then

                CopyGlassAssemblytoSash_Vinyl(common)

                AddAssembliesThatVendorDoesNotProvide(common)

            End If

            If blnPerms = True Then
                ' Report instructions come from the vinyl or wood library function, matching the
                ' material flag.
                LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddReportInstructions_Vinyl", PKParameters1)
            Else
                LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddReportInstructions_Wood", PKParameters1)
            End If


            ' The loose glazing bead assembly is added before component-part filtering, so that
            ' filtering sees it.
            AddLooseGlazingBeadAssembly(common)
            If blnPerms = True Then
                ComponentPartsBOMFiltering_Vinyl(common)
            Else
                ComponentPartsBOMFiltering_Wood(common)
            End If


            ' Other-shape units skip assembly removal flagging.
            If blnOtherShape = False Then
                FlagBOMAssembliesForRemoval(common)
            End If

            EDIInstructions_FiberglassPanels(common)


            If blnPerms = False Then
                ' Wood-only block: species instruction values are changed first, then the
                ' cut-stock step is timed.
                FSC_ChangeAllSpeciesInstructionValues(common)
                'Add the PartProcessingTimeCalculation Instruction to the first Assembly of the BOM
                Dim partProcessingTimer As Single
                Dim totalPartProcessingTimer As Single
                ' Timer returns seconds since midnight as a Single. Both variables start at the
                ' same instant, so afterwards partProcessingTimer holds the elapsed seconds of the
                ' cut-stock call alone; for example, 10.0 before and 12.5 after gives 2.5.
                partProcessingTimer = Microsoft.VisualBasic.Timer
                totalPartProcessingTimer = Microsoft.VisualBasic.Timer
                GetFinishedPartsWithCutstockParts(common)
                partProcessingTimer = Microsoft.VisualBasic.Timer - totalPartProcessingTimer


                Dim strTimerText As String = ""

                If common.MultiLevelBOM.Count > 0 Then
                    ' Written only when the common BOM has at least one assembly, because the
                    ' instruction goes on the first one.
                    AddNewAssembyInstruction(common.MultiLevelBOM(0), "Total Wood Part Processing Time", partProcessingTimer) 'This will capture the total Wood part processing time.
                End If


                ' Extrusion parts are moved into sub-assemblies after the cut-stock parts exist.
                MoveExtrusionPartsToSubAssemblies(common)

                TriEuroHingePurchasingRoutingsAndInstructions(common)

                For Each win As AWindow In common.Windows
                    For Each bommultiLevel As CommonLibrary.MultilevelBom In win.MultiLevelBOM
                        ' Bar parts are split per window assembly, for binning and carting.
                        SplitPDLBarPartsForBinningAndCarting(common, bommultiLevel)
                    Next
                Next

                ' blnVivantePerms selects one of two mutually exclusive sets of paint-shop,
                ' routing and report library functions.
                If blnVivantePerms = True Then
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddFortCollinsPaintShopRoutingsAndInstructions", PKParameters1)
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "Add_1215F_FortCollinsLooseCartPartsList", PKParameters1)
                Else
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddBradedorPaintShopRoutingsAndInstructions", PKParameters1)
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddRoutingsAndInstructions_AfterSubAssembliesCreated", PKParameters1)
                    'Bradedor OBS radius sash routings and instructions
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddBradedorRadiusUnitRoutingsAndInstructions", PKParameters1)
                    'create warehouse pick and pack instructions
                    'for both GRILLE LOOSE CART PARTS LIST and SPECIAL ORDER ITEMS LOOSE CART PARTS LIST
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddBradedorWarehouseScheduleAndReportInstruction", PKParameters1)
                    'create report instructions from parts to assemblies
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddReportInstructionsFromPartsToAssemblies", PKParameters1)
                End If

                'Needs to run before the purchasing instructions below:
                AddReceivingSortGroupInstruction(common)

                For Each bommultiLevel As CommonLibrary.MultilevelBom In common.MultiLevelBOM
                    ' Purchasing instructions go on every common assembly, and then on every
                    ' window assembly in the loop below.
                    zAdd_PurchasingInstructions(bommultiLevel)
                Next

                For Each win As AWindow In common.Windows
                    For Each bommultiLevel As CommonLibrary.MultilevelBom In win.MultiLevelBOM
                        zAdd_PurchasingInstructions(bommultiLevel)
                    Next
                Next
            Else

                ' Vinyl branch: the cut-stock step runs here only for the three flagged product
                ' types. For the series checked below, it is called again after extrusions are
                ' moved to sub-assemblies.
                If blnForgentPerms = True Or blnFSCSlidingDoorPerms = True Or blnFSCSlidingDoorTransomPerms = True Then
                    GetFinishedPartsWithCutstockParts(common)
                End If
                'create report instructions from parts to assemblies
                LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddReportInstructionsFromPartsToAssemblies", PKParameters1)
                MoveExtrusionPartsToSubAssemblies(common)
                ' Only these two series get vinyl special-order assembly instructions, on common
                ' assemblies with the first window and on window assemblies with their own window.
                If common.Windows(0).SeriesName = "Teutonic Series" Or common.Windows(0).SeriesName = "Forgent Series" Then
                    For Each bommultiLevel As CommonLibrary.MultilevelBom In common.MultiLevelBOM
                        AddSpecialOrderAssemblyInstructions_Vinyl(bommultiLevel, common.Windows(0))
                    Next
                    For Each win As AWindow In common.Windows
                        For Each bommultiLevel As CommonLibrary.MultilevelBom In win.MultiLevelBOM
                            AddSpecialOrderAssemblyInstructions_Vinyl(bommultiLevel, win)
                        Next
                    Next
                End If
                If common.Windows(0).SeriesName = "Forgent Series" Then
                    GetFinishedPartsWithCutstockParts(common)
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddRoutingsAndInstructions_AfterSubAssembliesCreated", PKParameters1)
                End If

            End If

            For Each bommultiLevel As CommonLibrary.MultilevelBom In common.MultiLevelBOM
                ' Inventory method instructions are added for both branches, to every common
                ' assembly and every window assembly.
                AddInventoryMethodInstructionToParts(bommultiLevel)
            Next

            For Each win As AWindow In common.Windows
                For Each bommultiLevel As CommonLibrary.MultilevelBom In win.MultiLevelBOM
                    AddInventoryMethodInstructionToParts(bommultiLevel)
                Next
            Next

            If blnPerms = True Then

            End If

            '********************
            If common.Windows(0).SeriesName = "Forgent Series" Or common.Windows(0).SeriesName = "Teutonic Series" Then

                For Each win As AWindow In common.Windows
                    For Each bommultiLevel As CommonLibrary.MultilevelBom In win.MultiLevelBOM

                        ' For these two series, each window assembly gets parent labels, cart
                        ' names, and hinging and location IDs.
                        AddParentLabelsOnSubAssemblies(common, bommultiLevel)
                        AddCartNamesOnSubAssemblies(common, win, bommultiLevel)
                        AddHinging_UnitLocationIDOnSubAssemblies(common, bommultiLevel)

                    Next
                Next
            End If

            'This code block executes only for Heritage and Ultra when the product name contains Double Hung.
            Dim strProductName As String
            ' The product name is read once from the first window. It is reused by the double-hung
            ' check here and the casement/awning check further down.
            strProductName = CustomString("ReturnWindowProductName", Nothing, common.Windows(0))
            If common.Windows(0).SeriesName = "Heritage Series" Or common.Windows(0).SeriesName = "Ultra Series" Then
                If strProductName.Contains("Double Hung") Then

                    For Each win As Window In common.Windows
                        Dim strRadiusBlindStop As String

                        ' Per window, a "Yes" answer routes that window's Frame sub-assemblies,
                        ' and also every common assembly whose name contains the exterior casing
                        ' text.
                        strRadiusBlindStop = GetQuestionCurrentBackEndValue(win, "Unit", "Radius Blind Stop/Casing")

                        For Each bommultiLevel As CommonLibrary.MultilevelBom In win.MultiLevelBOM

                            'added the following code to handle Radius SDL
                            For Each bommultiLevel2 As CommonLibrary.MultilevelBom In bommultiLevel
                                If bommultiLevel2.Name = "Frame" Then
                                    If strRadiusBlindStop = "Yes" Then
                                        AddRouteCoutes_ReleaseViewOnSubassemblies_Variation6(common, bommultiLevel2)

                                    End If
                                End If
                            Next

                        Next

                        ' This loop sits inside the per-window loop, so common exterior casing
                        ' assemblies are visited once per window. They are routed again for each
                        ' window that answered "Yes".
                        For Each bomMultiLevel As CommonLibrary.MultilevelBom In common.MultiLevelBOM
                            If bomMultiLevel.Name.Contains("Exterior Casing/Accessories") Then
                                If strRadiusBlindStop = "Yes" Then
                                    AddRouteCoutes_ReleaseViewOnSubassemblies_Variation6(common, bomMultiLevel)

                                End If
                            End If
                        Next
                    Next

                End If
            End If
            '********************************

            Dim strTransomFrameFinish As String
            Dim strTransomSashFinish As String
            Dim strTransomExtensionJambsFinish As String

            ' The interior finishes of frame, sash and extension jambs are read from the first
            ' window. "Stain" appearing in any of the three sets blnPaint.
            strTransomFrameFinish = GetSpeciesFinishColorDescription(common.Windows(0), "Frame", "Interior", True).Finish
            strTransomSashFinish = GetSpeciesFinishColorDescription(common.Windows(0), "Sash", "Interior", True).Finish
            strTransomExtensionJambsFinish = GetSpeciesFinishColorDescription(common.Windows(0), "Extension Jambs", "Interior", True).Finish

            Dim blnPaint As Boolean = False

            If strTransomFrameFinish.Contains("Stain") Or strTransomSashFinish.Contains("Stain") Or strTransomExtensionJambsFinish.Contains("Stain") Then
                blnPaint = True
            End If

            'Add the paint and stain routings if the Interior color is not Primed Latex, Unfinished, Primed,

            If common.Windows(0).SeriesName <> "Forgent Series" Then
                ' Outside this series, the paint-shop routing is added when any of the three
                ' finishes is not empty, "None", "Unfinished" or "Primed Latex". Only the
                ' extension jambs also count plain "Primed" as uncoated. For example, frame
                ' "Primed" with sash "Unfinished" and jambs "Primed" still adds the routing,
                ' through the frame.
                If (strTransomFrameFinish <> "Primed Latex" And strTransomFrameFinish <> "Unfinished" _
                And strTransomFrameFinish <> "" And strTransomFrameFinish <> "None") _
                Or (strTransomExtensionJambsFinish <> "Primed Latex" And strTransomExtensionJambsFinish <> "Primed" _
                And strTransomExtensionJambsFinish <> "Unfinished" And strTransomExtensionJambsFinish <> "" _
                And strTransomExtensionJambsFinish <> "None") Or (strTransomSashFinish <> "Primed Latex" _
                And strTransomSashFinish <> "Unfinished" And strTransomSashFinish <> "" And strTransomSashFinish <> "None") Then
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddBradedorPaintShopRoutingsAndInstructions", PKParameters1)
                End If
            ElseIf common.Windows(0).SeriesName = "Forgent Series" Then
                ' For this series, only a stain finish adds the paint-shop routing.
                If blnPaint = True Then
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddBradedorPaintShopRoutingsAndInstructions", PKParameters1)
                End If

            End If


            ' The common assemblies are passed inside the per-window loop, so with two windows
            ' each common assembly gets the release view step twice.
            If common.Windows(0).SeriesName = "Forgent Series" Then
                For Each win As AWindow In common.Windows
                    For Each bommultiLevel As CommonLibrary.MultilevelBom In win.MultiLevelBOM
                        AddPaintShopReleaseViewOnSubAssemblies(common, bommultiLevel)
                    Next

                    For Each bommultiLevel As CommonLibrary.MultilevelBom In common.MultiLevelBOM
                        AddPaintShopReleaseViewOnSubAssemblies(common, bommultiLevel)
                    Next
                Next
            End If

            'Add Casement Hinging to all Casement Assemblies
            If common.Windows(0).SeriesName = "Ultra Series" Or common.Windows(0).SeriesName = "Heritage Series" Or common.Windows(0).SeriesName = "Classic Series" Then

                ' Casement or awning product names add hinging and location IDs plus casement
                ' parent labels to every window assembly.
                If strProductName.Contains("Casement") Or strProductName.Contains("Awning") Then

                    For Each win As AWindow In common.Windows
                        For Each bomMultiLevel As CommonLibrary.MultilevelBom In win.MultiLevelBOM
                            AddHinging_UnitLocationIDOnSubAssemblies(common, bomMultiLevel)
                            AddParentLabelsBradedorCasements(common, win, bomMultiLevel)
                        Next

                    Next
                End If

            End If


            'Remove the FinalAssembly Route Code from the Aluminum Extrusions Assembly
            RemoveFinalAssemblyRoutingsFromAluminumExtrusionAssemblies(common)

            ' Assembly reference IDs are set only when the user is on a development or test
            ' server.
            If CC_IsUserOnDevServer(common.Windows(0)) = True Or CC_IsUserOnTestServer(common.Windows(0)) = True Then

                SetAssemblyReferenceID(common)

            End If

            'Defective additional lines BOM processing

            If strUnit <> "Component Part Kit" Then

                ' Component part kits skip the additional-lines BOM.
                AdditionalLinesBOM(common)

            End If

            For Each bommultiLevel As CommonLibrary.MultilevelBom In common.MultiLevelBOM
                ' Special-order instructions are applied in turn to common assemblies, window
                ' assemblies, window-group additional lines and common additional lines. Lead-time
                ' offsets are added to the common object and to each additional line.
                AddSpecialOrderAssemblyInstructions(bommultiLevel)
            Next

            For Each win As AWindow In common.Windows
                For Each bommultiLevel As CommonLibrary.MultilevelBom In win.MultiLevelBOM
                    AddSpecialOrderAssemblyInstructions(bommultiLevel)
                Next
            Next

            AddLeadTimeOffsetInstructionsToAssemblies(common)

            ' Each window set's parent group is processed by index. If several sets share one
            ' parent group, its additional lines are processed once per set.
            For Each ws As Windowset In common.WindowSets
                For intCountAL As Integer = 0 To ws.ParentWindowGroup.AdditionalLines.Count - 1 Step 1
                    For Each bommultiLevel As CommonLibrary.MultilevelBom In ws.ParentWindowGroup.AdditionalLines(intCountAL).MultiLevelBOM
                        AddSpecialOrderAssemblyInstructions(bommultiLevel)
                    Next
                    AddLeadTimeOffsetInstructionsToAssemblies(ws.ParentWindowGroup.AdditionalLines(intCountAL))
                Next

            Next

            For intCountAL As Integer = 0 To common.AdditionalLines.Count - 1 Step 1
                For Each bommultiLevel As CommonLibrary.MultilevelBom In common.AdditionalLines(intCountAL).MultiLevelBOM
                    AddSpecialOrderAssemblyInstructions(bommultiLevel)
                Next
                AddLeadTimeOffsetInstructionsToAssemblies(common.AdditionalLines(intCountAL))
            Next

            AddWindowGroupDimensionInstructions(common)
            WorkOrderDescriptions(common, common)
            AddBradedorWoodPartsMasterToCommonInstructions(common)

            For Each win As AWindow In common.Windows
                ' Unit assemblies are filtered per window, before the fake common-frame assemblies
                ' are added.
                AFilterUnitBOMAssemblies(win)
            Next

            For Each win As AWindow In common.Windows
                ' The fake unit assemblies are added once for the whole unit at the first
                ' common-frame window, unless the unit is other shape. Otherwise, the Display Unit
                ' answer read from the first window's wrapping decides, for every window, whether
                ' tabletop display parts and routings are added.
                If CC_IsCommonFrameProduct(win) = True And blnOtherShape = False Then
                    AddFakeUnitAssembliesToCommonFrameBOM(common)
                    Exit For
                ElseIf GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Display Unit") = "Tabletop Display" Then
                    TableTopDisplay_AddPartsAndRoutings(common, win)
                End If
            Next

            AddComponentPartPackagingScheduleAndRoutings_Vinyl(common)

            If blnPerms = False And blnVivantePerms = False Then
                ' Only wood units that are not flagged by blnVivantePerms move their master
                ' schedule work center for paint-shop capacity.
                LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "ChangeMasterScheduleWorkCenterForPaintShopCapacity", PKParameters1)
            End If


            If common.Windows(0).SeriesName = "Forgent Series" Or (common.Windows(0).SeriesName = "Teutonic Series" And blnFSCSlidingDoorPerms = True) Then
                ' Impact routings are added for this series, and for the other series only when it
                ' is a sliding door.
                AddPDL_ImpactRoutingsForgent(common)
            End If

            'Filter Other Shape Assemblies
            'Function AFilterBOMAssemblies can be called to remove assemblies from the Unit BOM that is generating the Other Shape values
            For Each win As AWindow In common.Windows
                ' bFilterBOM is not set in this method. When it is True, each window's top-level
                ' assemblies are filtered, and instructions are sorted for them and for every
                ' child assembly. Each child's part list is then passed to the part-list filter.
                If bFilterBOM = True Then
                    If win.MultiLevelBOM IsNot Nothing Then
                        If win.MultiLevelBOM.Count > 0 Then
                            ' The upper bound is evaluated once when the loop starts, so it does
                            ' not follow count changes made inside the loop.
                            For intCounter As Integer = 0 To win.MultiLevelBOM.Count - 1 Step 1

                                Dim bommultiLevel = win.MultiLevelBOM(intCounter)

                                'Remove all the assemblies you want
                                AFilterBOMAssemblies(bommultiLevel)
                                SortAssemblyInstructions(common, bommultiLevel)

                                Dim strAssemblyName As String
                                For Each multilevelBOMPart As CommonLibrary.MultilevelBom In win.MultiLevelBOM(intCounter)
                                    strAssemblyName = multilevelBOMPart.Name
                                    SortAssemblyInstructions(common, multilevelBOMPart)

                                Next

                                For Each multilevelBOMPart As CommonLibrary.MultilevelBom In win.MultiLevelBOM(intCounter)
                                    Dim bomPartList As CommonLibrary.MultilevelBomPartList = multilevelBOMPart.Parts
                                    FilterMultiLevelBOMPartList(bomPartList)
                                Next

                                ' Field-service units and component part kits repeat unit assembly
                                ' filtering, once for each top-level assembly.
                                If CC_IsFieldService(win) Or strUnit = "Component Part Kit" Then
                                    AFilterUnitBOMAssemblies(win)
                                End If
                            Next
                        End If
                    End If
                End If

            Next

            'Remove Assemblies with no Parts in the BOM
            For Each bommultiLevel As CommonLibrary.MultilevelBom In common.MultiLevelBOM
                Dim bomPartList As CommonLibrary.MultilevelBomPartList = bommultiLevel.Parts
                ' Common assembly part lists go through the same part-list filter as the window
                ' ones.
                FilterMultiLevelBOMPartList(bomPartList)
            Next

            'Filter if only the Parent Window Assembly Instructions assembly exists.
            Dim blnRemovewinGroupAssembly As Integer = 0
            ' When the common BOM holds only the parent instructions assembly and no window has
            ' any assembly, that assembly is tagged for removal. For example, one window with two
            ' assemblies gives a count of 2, and no tag is added.
            If common.MultiLevelBOM.Count = 1 AndAlso common.MultiLevelBOM(0).Name = "Parent Window Assembly Instructions" Then
                For Each win As AWindow In common.Windows
                    For Each bommultiLevel As CommonLibrary.MultilevelBom In win.MultiLevelBOM
                        blnRemovewinGroupAssembly += 1
                    Next
                Next
                If blnRemovewinGroupAssembly = 0 Then
                    AddNewAssembyInstruction(common.MultiLevelBOM(0), "RemoveAssembly", "%*#@")
                End If

            End If

            'BOM Assemblies are filtered when the data is rebuilt and they should be filtered prior to calculating the Windows BOM

            '0 is the correct array location. The BOM is filtered on the basis of the first window
            If common.MultiLevelBOM.Count > 0 Then
                ' Wrapping assembly filtering runs on the first common assembly only.
                AFilterWrappingBOMAssemblies(common, common.MultiLevelBOM(0))
            End If


            For intCountAL As Integer = 0 To common.AdditionalLines.Count - 1 Step 1
                For intCountBOM = 0 To common.AdditionalLines(intCountAL).MultiLevelBOM.Count - 1 Step 1
                    Dim cMultilevelBomPartList As CommonLibrary.MultilevelBomPartList
                    cMultilevelBomPartList = common.AdditionalLines(intCountAL).MultiLevelBOM(intCountBOM).Parts
                    ' The part lists of every assembly in the common additional lines are filtered
                    ' too.
                    FilterMultiLevelBOMPartList(cMultilevelBomPartList)
                Next
            Next

            'Change the CutUnfinishedPanelExtrusion Assembly to CutPanelExtrusion if the 
            'Notch Bead Option = Vinyl
            ChangeAssemblyNames(common)

            ' Runs after the assembly names are changed, so it sees the renamed assemblies.
            AddUnfinshedPartInstruction(common)

            If Not blnPerms = True Then
                ' Combined paint assemblies are added only for non-vinyl units.
                AddCombinedPaintAssemblies(common)
            End If

        End If

        'These functions should be run outside the Logic that filters the BOM. OrdinalPosition
        'Set the Park Warehouse Location ID for all Internal Use Parts
        SetWarehouseLocationsToPerpetualInternalParts(common)

        ' These closing steps run whether or not the BOM pass ran. The stand-alone items that
        ' exited early already ran their own copies of them.
        RouteCommonInstructionsAssemblyToPlanningSchedule(common)

        AddAssemblyInstructionsToAllCommonInstrucitonAssembliesInTheBOM(common)

        ' Final filtering takes exactly one of three modes: manufactured-product filtering,
        ' other-shape filtering, or per-window filtering for windows that pass CC_RunFentechBOM.
        ' CC_RunBOM is checked again here instead of reusing the flag, so the field-service switch
        ' does not change which mode runs.
        If CC_RunBOM(common.Windows(0)) = False Or CC_IsVistaLuxeAL(common.Windows(0)) = True Then
            MacpacManufacturedProductBOMFiltering(common, common)
            If CC_IsVistaLuxeAL(common.Windows(0)) = True Then
                For Each ws As Windowset In common.WindowSets
                    For intCountAL As Integer = 0 To ws.ParentWindowGroup.AdditionalLines.Count - 1 Step 1
                        For Each bommultiLevel As CommonLibrary.MultilevelBom In ws.ParentWindowGroup.AdditionalLines(intCountAL).MultiLevelBOM
                            ' The call receives the additional line itself, not the loop's
                            ' assembly, so it repeats with the same arguments once per assembly in
                            ' that line.
                            MacpacManufacturedProductBOMFiltering(common, ws.ParentWindowGroup.AdditionalLines(intCountAL))
                        Next
                    Next
                Next
                For intCountAL As Integer = 0 To common.AdditionalLines.Count - 1 Step 1
                    For Each bommultiLevel As CommonLibrary.MultilevelBom In common.AdditionalLines(intCountAL).MultiLevelBOM
                        MacpacManufacturedProductBOMFiltering(common, common.AdditionalLines(intCountAL))
                    Next
                Next
            End If
        ElseIf blnOtherShape = True Then
            OtherShapeUnitWrappingBOMFiltering(common)
        Else
            For Each win As Window In common.Windows
                If CC_RunFentechBOM(win) = True Then
                    FentechBOMFiltering(common, win)
                End If
            Next
        End If

        ' Configuration options are added before the last part check, so the check also covers
        ' them.
        AddConfigurationOptions(common)


        CheckPartValues(common)

        'Set MultilevelBOMs to nothing if there are no multilevelBomParts over COM-11156
        For Each win As AWindow In common.Windows
            ' Empty window BOM collections are set to Nothing, so any code that reads them after
            ' this method must allow for a Nothing value.
            If win.MultiLevelBOM.Count = 0 Then
                win.MultiLevelBOM = Nothing
            End If
        Next

#End Region 'data filtering and sorting

    End Sub

End Class
