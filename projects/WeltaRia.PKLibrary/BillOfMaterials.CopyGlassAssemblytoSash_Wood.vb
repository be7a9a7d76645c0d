' Rearranges multilevel bills of materials by copying assemblies and parts into new parent
' assemblies. Each original keeps its place in its collection and is tagged with a
' "RemoveAssembly" instruction. Per window, glass, grille bar and astragal assemblies are copied
' into the sash or panel they belong to, and frame parts tagged for the sill are gathered into
' sill assemblies. Accessory packs and automation kits are copied up to the order level. At order
' level, every assembly can also be nested under the "Parent Window Assembly Instructions"
' assembly, and one frame shape gets two new parts derived from its head part. Instructions are
' deleted by name, all matching entries at once, from a live instruction list.
Imports System
Imports System.Collections
Imports System.Math
Imports System.Convert
Imports WeltaRia.VSAClasses
Imports System.Runtime.InteropServices

Imports ZALDETIA.DataAccessInterface
Imports WeltaRia.DataServices
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.DataAccessInterface.VSARepository
Imports CCI.Win.WindowClasses
Imports WeltaRia.WindowClassLibrary
Imports TormeVex.PropertyClasses
Imports TormeVex.PartClasses

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

 ''' <summary>
 ''' Visits every window and every top-level unit assembly in its multilevel BOM, routing each child
 ''' assembly by name. Only the first matching ElseIf branch runs for a child, so a name that
 ''' contains "Glass" never reaches the grille, astragal or frame branches. After a unit's children
 ''' are handled, the unit is passed to AFilterBOMAssemblies.
 ''' </summary>
 Private Sub CopyGlassAssemblytoSash_Wood(ByVal common As VSACommon)
        ' Per-window flags, recomputed at the top of each window iteration and read only by the
        ' Frame branch.
        Dim bIsdFoldingDoor, bIsSlidingDoor, bMultiSlideDoor, bIsExteriorDoor As Boolean
        Dim bIsUltra, bIsClassic, bIsHeritage As Boolean
        For i As Integer = 0 To common.Windows.Count - 1
            bIsdFoldingDoor = CSSharedFunctions.CC_IsFoldingDoorOrWindow(common.Windows.Item(i))
            bIsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(common.Windows.Item(i))
            bMultiSlideDoor = CSSharedFunctions.CC_IsMultiSlide(common.Windows.Item(i))
            bIsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(common.Windows.Item(i))
            bIsUltra = CSSharedFunctions.CC_IsUltra(common.Windows.Item(i))
            bIsClassic = CSSharedFunctions.CC_IsClassic(common.Windows.Item(i))
            bIsHeritage = CSSharedFunctions.CC_IsHeritage(common.Windows.Item(i))
            ' The unit type decides whether a sliding door gets a sill assembly; a field-service
            ' unit reads "Replacement Item" instead of "Unit Type".
            Dim sUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(i), "Unit", "Unit Type", True, "")
            If CSSharedFunctions.CC_IsFieldService(common.Windows.Item(i)) Then
                sUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows.Item(i), "Unit", "Replacement Item", True, "")
            End If

            ' lCnt indexes the window's top-level unit assemblies; the inner loop walks the
            ' children of one unit.
            For lCnt As Integer = 0 To common.Windows.Item(i).MultiLevelBOM.Count - 1

                For Each bomMaterial As MultilevelBom In common.Windows.Item(i).MultiLevelBOM.Item(lCnt)
                    ' Glass and grille assemblies are located through helper lookups and skipped
                    ' when no matching sash is returned. Astragals are matched against siblings
                    ' within the same unit.
                    If bomMaterial.Name.Contains("Glass") Then
                        Dim sashAssm As MultilevelBom = GetMatchingSashAssemblyforGlassAssembly(common.Windows.Item(i), bomMaterial)
                        If Not sashAssm Is Nothing Then
                            Dim tempAssm As New MultilevelBom
                            ' The copy, not the original, goes into the sash, and the original is
                            ' then tagged for removal, so the tree is not restructured while it is
                            ' being enumerated.
                            tempAssm = CopyBOMAssemblies(tempAssm, bomMaterial, True, True)
                            sashAssm.Add(tempAssm)
                            Dim newInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                            bomMaterial.Instructions.Add(newInstruction)
                            ' The panel label is read from the copy and pushed onto the sash, so
                            ' the sash carries the label of the glass it now holds.
                            If Not tempAssm.Instructions.Item("Panel Label") Is Nothing Then
                                AddNewAssembyInstruction(sashAssm, "Panel Label", tempAssm.Instructions.Item("Panel Label").Value)
                            End If
                        End If
                    ElseIf bomMaterial.Name.Contains("Grille Bars") Or bomMaterial.Name.Contains("PDL Bars") Or bomMaterial.Name.Contains("Wood Removable Bars") Then
                        ' Matches name substrings such as "Grille Bars" or "PDL Bars", so longer
                        ' names that contain them also land here.
                        Dim sashAssm As MultilevelBom = GetMatchingSashAssemblyforGrilleBarAssembly(common.Windows.Item(i), bomMaterial)
                        If Not sashAssm Is Nothing Then
                            Dim tempAssm As New MultilevelBom
                            tempAssm = CopyBOMAssemblies(tempAssm, bomMaterial, True, True)
                            sashAssm.Add(tempAssm)
                            Dim newInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                            bomMaterial.Instructions.Add(newInstruction)
                            If Not tempAssm.Instructions.Item("Panel Label") Is Nothing Then
                                AddNewAssembyInstruction(sashAssm, "Panel Label", tempAssm.Instructions.Item("Panel Label").Value)
                            End If
                        End If
                    ElseIf bomMaterial.Name = "Astragal" Then
                        ' Exact name "Astragal": the target is a sibling whose name contains
                        ' "Panel" and whose "Panel Label" equals the astragal's. An astragal
                        ' without a panel label is left untouched.
                        If Not bomMaterial.Instructions.Item("Panel Label") Is Nothing Then
                            Dim sPanelName As String = bomMaterial.Instructions.Item("Panel Label").Value
                            For Each UnitSash As MultilevelBom In common.Windows.Item(i).MultiLevelBOM.Item(lCnt)
                                ' Skips the astragal itself and siblings without a panel label
                                ' before comparing labels.
                                If Not UnitSash Is bomMaterial AndAlso Not UnitSash.Instructions.Item("Panel Label") Is Nothing AndAlso UnitSash.Name.Contains("Panel") Then
                                    Dim sSashName As String = UnitSash.Instructions.Item("Panel Label").Value
                                    If sPanelName = sSashName Then
                                        Dim tempAssm As New MultilevelBom
                                        tempAssm = CopyBOMAssemblies(tempAssm, bomMaterial, True, True)
                                        UnitSash.Add(tempAssm)
                                        Dim newInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                                        bomMaterial.Instructions.Add(newInstruction)
                                        ' The same instruction object is added to the astragal and
                                        ' to each of its child assemblies, so the whole subtree is
                                        ' tagged.
                                        For Each tempasm As MultilevelBom In bomMaterial
                                            tempasm.Instructions.Add(newInstruction)
                                        Next
                                        ' Only the first matching panel receives the copy, even if
                                        ' several share the label.
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    ElseIf bomMaterial.Name.StartsWith("Astragal") Then
                        ' Names that start with "Astragal" but are not exactly "Astragal" are
                        ' placed by the "Astragal Location" instruction, whose value must equal a
                        ' sibling's Name.
                        If Not bomMaterial.Instructions.Item("Astragal Location") Is Nothing Then
                            Dim sPanelName As String = bomMaterial.Instructions.Item("Astragal Location").Value
                            For Each UnitSash As MultilevelBom In common.Windows.Item(i).MultiLevelBOM.Item(lCnt)
                                If Not UnitSash Is bomMaterial AndAlso sPanelName = UnitSash.Name Then
                                    Dim tempAssm As New MultilevelBom
                                    tempAssm = CopyBOMAssemblies(tempAssm, bomMaterial, True, True)
                                    UnitSash.Add(tempAssm)
                                    Dim newInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                                    bomMaterial.Instructions.Add(newInstruction)
                                    For Each tempasm As MultilevelBom In bomMaterial
                                        tempasm.Instructions.Add(newInstruction)
                                    Next
                                    ' Here the label flows the other way: the copy receives the
                                    ' target sash's panel label.
                                    If Not UnitSash.Instructions.Item("Panel Label") Is Nothing Then
                                        AddNewAssembyInstruction(tempAssm, "Panel Label", UnitSash.Instructions.Item("Panel Label").Value)
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                        Dim bHasFloorSill As Boolean = CSSharedFunctions.CC_IsWindowWithFloorSill(common.Windows.Item(i))
                    ElseIf bomMaterial.Name.Contains("Frame") And (common.Windows.Item(i).ProductType.ToString.Contains("StileAndRailDoor") Or bIsdFoldingDoor Or bMultiSlideDoor Or CSSharedFunctions.CC_IsWindowWithFloorSill(common.Windows.Item(i)) Or (bIsExteriorDoor And (bIsUltra Or bIsClassic Or bIsHeritage))) Then


                        ' Reached only for a Frame assembly on a stile-and-rail door, a folding or
                        ' multi-slide unit, a unit with a floor sill, or an Ultra, Classic or
                        ' Heritage exterior door. Sliding doors get a sill only when the unit type
                        ' is "Sill Only"; all other qualifying units always do.
                        If Not (bIsSlidingDoor And sUnitType <> "Sill Only") Then
                            ' Local sill assembly that collects sill parts with no "Part for
                            ' Units" value; it is attached to the frame only if it ends up with
                            ' parts.
                            Dim sillAssm As New MultilevelBom("Sill", 1)
                            sillAssm.Description = "Sill"
                            AddNewAssembyInstruction(sillAssm, "Assembly Description", "Sill")
                            For Each frameAssmPart As MultilevelBomPart In bomMaterial.Parts
                                ' A part belongs to the sill when its "Parent Assembly"
                                ' instruction is "Sill"; parts without that instruction stay with
                                ' the frame.
                                If Not frameAssmPart.Instructions.Item("Parent Assembly") Is Nothing AndAlso frameAssmPart.Instructions.Item("Parent Assembly").Value = "Sill" Then
                                    Dim newPart As New MultilevelBomPart

                                    newPart = CopyBOMParts(newPart, frameAssmPart)
                                    ' Parts naming specific units go to a shared order-level
                                    ' assembly named "Sill N" instead of the frame's own sill.
                                    If GetInstructionValues(newPart.Instructions.Item("Part for Units")) <> "" Then
                                        Dim iNewAssmCnt As Integer = 1
                                        Dim bFound As Boolean = False
                                        ' iNewAssmCnt starts at 1 and is raised for each "Sill "
                                        ' assembly seen, so with "Sill 1" and "Sill 2" present and
                                        ' neither matching, the new assembly is named "Sill 3".
                                        For Each sillunitAssm As MultilevelBom In common.MultiLevelBOM
                                            If sillunitAssm.Name.StartsWith("Sill ") Then
                                                iNewAssmCnt += 1
                                                ' A match needs the assembly's "Assembly for Units"
                                                ' to equal the part's "Part for Units"; only the
                                                ' first such assembly takes the part.
                                                If GetInstructionValues(sillunitAssm.Instructions.Item("Assembly for Units")) = GetInstructionValues(newPart.Instructions.Item("Part for Units")) Then
                                                    sillunitAssm.Parts.Add(newPart)
                                                    bFound = True
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        ' The new order-level sill inherits the frame's routing
                                        ' workstations and the sub-unit inclusion instruction for
                                        ' this window.
                                        If bFound = False Then
                                            Dim newUnitSill As New MultilevelBom("Sill " & iNewAssmCnt, 1)
                                            AddNewAssembyInstruction(newUnitSill, "Assembly for Units", GetInstructionValues(newPart.Instructions.Item("Part for Units")))
                                            newUnitSill.Parts.Add(newPart)
                                            common.MultiLevelBOM.Add(newUnitSill)
                                            Dim RoutingColl As ArrayList = newUnitSill.Routing
                                            For Each oWorkstation As CommonLibrary.Scheduling.Workstation In bomMaterial.Routing
                                                RoutingColl.Add(oWorkstation)
                                            Next
                                            AddIsSubUnitIncludedAssemblyInstruction(common.Windows.Item(i), newUnitSill)
                                        End If
                                    Else
                                        ' Parts with an empty "Part for Units" value stay with
                                        ' this frame's local sill assembly.
                                        sillAssm.Parts.Add(newPart)
                                    End If
                                    ' The original frame part is tagged, leaving the copy as the
                                    ' only live instance.
                                    Dim newInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                                    frameAssmPart.Instructions.Add(newInstruction)
                                End If
                            Next
                            ' Runs only after all sill parts have been copied and tagged, outside
                            ' the loop over the frame's parts.
                            Me.FilterMultiLevelBOMPartList(bomMaterial.Parts)
                            If sillAssm.Parts.Count > 0 Then
                                ' Frame instructions are added only when the sill lacks one of
                                ' that name, so the sill keeps its own "Assembly Description" of
                                ' "Sill".
                                For Each frameInstruction As MultilevelBomInstruction In bomMaterial.Instructions
                                    If sillAssm.Instructions.Item(frameInstruction.Name) Is Nothing Then sillAssm.Instructions.Add(frameInstruction)
                                Next
                                ' The sill becomes a child of the frame and gets the frame's
                                ' routing appended to its own Routing list.
                                bomMaterial.Add(sillAssm)
                                Dim RoutingColl As ArrayList = sillAssm.Routing
                                For Each oWorkstation As CommonLibrary.Scheduling.Workstation In bomMaterial.Routing
                                    RoutingColl.Add(oWorkstation)
                                Next
                                AddIsSubUnitIncludedAssemblyInstruction(common.Windows.Item(i), sillAssm)
                            End If
                        End If
                        ''Moves the accessory pack and automation kit assemblies up to the order level
                        For Each AcPackAssm As MultilevelBom In common.Windows.Item(i).MultiLevelBOM.Item(lCnt)
                            ' Runs once for each qualifying Frame child, scanning all siblings in
                            ' the same unit.
                            If AcPackAssm.Name = "Accessory Pack" Or AcPackAssm.Name = "Automation Kit" Then
                                Dim tempasm As New MultilevelBom
                                tempasm = CopyBOMAssemblies(tempasm, AcPackAssm, True, True)
                                common.MultiLevelBOM.Add(tempasm)
                                Dim newInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                                AcPackAssm.Instructions.Add(newInstruction)
                            End If
                        Next
                    End If


                Next
                ' Applied to each unit after all of its children have been processed.
                AFilterBOMAssemblies(common.Windows.Item(i).multilevelBOM.Item(lCnt))
            Next

        Next

    End Sub
    ''' <summary>
    ''' Looks for the first top-level assembly named "Parent Window Assembly Instructions" and does
    ''' nothing if none exists.
    ''' </summary>
    Private Sub RestructureWrappingAssemblies(ByVal Common As VSACommon)
        Dim bomMaterial As MultilevelBom = Nothing
        Dim objAssembly As MultilevelBom
        For i = 0 To Common.MultiLevelBOM.Count - 1
            If Common.MultiLevelBOM.Item(i).Name = "Parent Window Assembly Instructions" Then
                bomMaterial = Common.MultiLevelBOM.Item(i)
                Exit For
            End If
        Next
        ' Every other top-level assembly is copied under the parent and tagged; the top-level
        ' Count does not grow, because copies are added as children of the parent.
        If Not bomMaterial Is Nothing Then
            For j = 0 To Common.MultiLevelBOM.Count - 1
                objAssembly = Common.MultiLevelBOM.Item(j)
                If Common.MultiLevelBOM.Item(j).Name <> "Parent Window Assembly Instructions" Then
                    Dim tmpAssembly As New MultilevelBom
                    tmpAssembly = CopyBOMAssemblies(tmpAssembly, objAssembly, True, True)
                    bomMaterial.Add(tmpAssembly)
                    Dim newInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                    objAssembly.Instructions.Add(newInstruction)
                    ' Each child of the original is copied again into the new copy, and tagged
                    ' with the same instruction object as its parent.
                    For Each UnitAssembly As MultilevelBom In objAssembly
                        Dim sillAssembly As New MultilevelBom
                        sillAssembly = CopyBOMAssemblies(sillAssembly, UnitAssembly, True, True)
                        tmpAssembly.Add(sillAssembly)
                        UnitAssembly.Instructions.Add(newInstruction)
                    Next
                End If
            Next
        End If
    End Sub
    '******CODE added per PR 5110 to Add extra Head and jamb to sill for HR Extended
    Private Sub CreateExtraHeadJambPart(ByRef common)
        ' common is untyped and passed ByRef, so its Windows member is resolved at run time. Only
        ' eyebrow-shaped units of product type 9 in the "Latitude Series" are affected.
        For Each oWindow As AWindow In common.windows
            If oWindow.SeriesName = "Latitude Series" And oWindow.ProductType = 9 And oWindow.Shape.ToString.Contains("Eyebrow") Then
                For Each unitAssembly As MultilevelBom In oWindow.MultiLevelBOM
                    For Each FrameAssembly As MultilevelBom In unitAssembly
                        ' Only the first child named "Frame" in each unit assembly is handled,
                        ' because of the Exit For after the parts are added.
                        If FrameAssembly.Name = "Frame" Then
                            Dim newTrimHead As New MultilevelBomPart("", 0)
                            Dim newTrimJamb As New MultilevelBomPart("", 0)
                            Dim sillPart As MultilevelBomPart = Nothing
                            ' The loop does not stop at a match, so the last sill part that has a
                            ' "SAW Process Code" is the one used.
                            For Each onePart As MultilevelBomPart In FrameAssembly.Parts
                                If onePart.Description.Contains("Sill") And Not onePart.Instructions.Item("SAW Process Code") Is Nothing Then
                                    sillPart = onePart
                                End If
                            Next
                            For Each onePart As MultilevelBomPart In FrameAssembly.Parts
                                ' Only the first head part with both "SAW Process Code" and "Cut
                                ' Length" is split; it is later tagged for removal.
                                If onePart.Description.Contains("Head") And Not onePart.Instructions.Item("SAW Process Code") Is Nothing And Not onePart.Instructions.Item("Cut Length") Is Nothing Then
                                    newTrimHead.ID = onePart.ID
                                    newTrimHead.Description = onePart.Description & " Temp"
                                    ' The head's original cut lengths are saved before any sill
                                    ' lengths are copied onto the temp part.
                                    Dim sCutLength As String = onePart.Instructions.Item("Cut Length").Value
                                    Dim sCutLengthFI As String = ""
                                    If Not onePart.Instructions.Item("Cut Length (Fractional Inches)") Is Nothing Then
                                        sCutLengthFI = onePart.Instructions.Item("Cut Length (Fractional Inches)").Value
                                    End If
                                    For Each PartInst As MultilevelBomInstruction In onePart.Instructions
                                        ' Radius and cut-angle instructions are left off the
                                        ' straight temp head.
                                        If Not PartInst.Name.Contains("Radius") And Not PartInst.Name.Contains("Cut Angle") Then
                                            newTrimHead.Instructions.Add(New MultilevelBomInstruction(PartInst.Name, PartInst.Value, PartInst.InstructionType))

                                        End If
                                    Next
                                    ' With a sill part, the temp head takes the sill's value and
                                    ' each length instruction that exists on both the sill and the
                                    ' temp head. Without one, it keeps the head's values.
                                    If Not sillPart Is Nothing Then
                                        newTrimHead.Value = sillPart.Value
                                        If Not sillPart.Instructions.Item("Cut Length") Is Nothing And Not newTrimHead.Instructions.Item("Cut Length") Is Nothing Then
                                            newTrimHead.Instructions.Item("Cut Length").Value = sillPart.Instructions.Item("Cut Length").Value
                                        End If
                                        If Not sillPart.Instructions.Item("Cut Length (Fractional Inches)") Is Nothing And Not newTrimHead.Instructions.Item("Cut Length (Fractional Inches)") Is Nothing Then
                                            newTrimHead.Instructions.Item("Cut Length (Fractional Inches)").Value = sillPart.Instructions.Item("Cut Length (Fractional Inches)").Value
                                        End If
                                        If Not sillPart.Instructions.Item("Saw Load Length") Is Nothing And Not newTrimHead.Instructions.Item("Saw Load Length") Is Nothing Then
                                            newTrimHead.Instructions.Item("Saw Load Length").Value = sillPart.Instructions.Item("Saw Load Length").Value
                                        End If
                                        If Not sillPart.Instructions.Item("Saw Load Length (Fractional Inches)") Is Nothing And Not newTrimHead.Instructions.Item("Saw Load Length (Fractional Inches)") Is Nothing Then
                                            newTrimHead.Instructions.Item("Saw Load Length (Fractional Inches)").Value = sillPart.Instructions.Item("Saw Load Length (Fractional Inches)").Value
                                        End If
                                    End If
                                    newTrimJamb.ID = onePart.ID
                                    newTrimJamb.Value = onePart.Value
                                    newTrimJamb.Description = onePart.Description & " Radius"
                                    For Each PartInst As MultilevelBomInstruction In onePart.Instructions
                                        ' The radius jamb drops every saw and welder instruction
                                        ' and keeps the rest, including the head's cut lengths.
                                        If Not PartInst.Name.Contains("Saw") And Not PartInst.Name.Contains("Welder") Then
                                            newTrimJamb.Instructions.Add(New MultilevelBomInstruction(PartInst.Name, PartInst.Value, PartInst.InstructionType))
                                        End If
                                    Next
                                    If Not newTrimJamb.Instructions.Item("Cut Length") Is Nothing Then
                                        newTrimJamb.Instructions.Item("Cut Length").Value = sCutLength
                                    End If
                                    If Not newTrimJamb.Instructions.Item("Cut Length (Fractional Inches)") Is Nothing Then
                                        newTrimJamb.Instructions.Item("Cut Length (Fractional Inches)").Value = sCutLengthFI
                                    End If
                                    Dim newInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                                    onePart.Instructions.Add(newInstruction)
                                    Exit For
                                End If
                            Next
                            ' Both new parts are added even when no head part qualified, in which
                            ' case they still carry only their constructor values.
                            FrameAssembly.Parts.Add(newTrimHead)
                            FrameAssembly.Parts.Add(newTrimJamb)
                            Exit For
                        End If
                    Next
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Removes every instruction whose Name equals oInstruction's Name, not just that object. It
    ''' walks a clone, so indexes in the live list shift as items are removed.
    ''' </summary>
    Private Sub DeleteInstructionFromAssembly(ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oInstruction As CommonLibrary.MultilevelBomInstruction)
        Dim AssInst As MultilevelBomInstructionList = oAssembly.Instructions
        Dim clonedInstruction As MultilevelBomInstructionList = CloneMultiLevelBOMInstructionList(oAssembly.Instructions)
        Dim counter = 0
        If Not clonedInstruction Is Nothing AndAlso clonedInstruction.Count > 0 Then
            For iCnt As Integer = 0 To clonedInstruction.Count - 1
                If clonedInstruction.Item(iCnt).Name = oInstruction.Name Then
                    ' Each earlier removal shifts the live list left by one. For names A, B, A, C
                    ' with A removed, index 0 is removed first, then clone index 2 maps to live
                    ' index 1, leaving B, C.
                    CType(AssInst, IList).RemoveAt(iCnt - counter)
                    counter += 1
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same name-based removal as DeleteInstructionFromAssembly, applied to a part's instruction
    ''' list.
    ''' </summary>
    Private Sub DeleteInstructionFromPart(ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal oInstruction As CommonLibrary.MultilevelBomInstruction)
        Dim PartsInst As MultilevelBomInstructionList = oPart.Instructions
        Dim clonedInstruction As MultilevelBomInstructionList = CloneMultiLevelBOMInstructionList(oPart.Instructions)
        Dim counter = 0
        If Not clonedInstruction Is Nothing AndAlso clonedInstruction.Count > 0 Then
            For iCnt As Integer = 0 To clonedInstruction.Count - 1
                If clonedInstruction.Item(iCnt).Name = oInstruction.Name Then
                    ' Subtracting the removal count keeps clone indexes aligned with the shrinking
                    ' live list.
                    CType(PartsInst, IList).RemoveAt(iCnt - counter)
                    counter += 1
                End If
            Next
        End If
    End Sub

End Class
