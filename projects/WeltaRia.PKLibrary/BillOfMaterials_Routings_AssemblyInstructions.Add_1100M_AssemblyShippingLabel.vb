' Assigns shipping crate labels, descriptions, label quantities and sort keys to multilevel BOM
' assemblies, and moves a sliding door's loose astragal, keeper and handle parts into separate
' shippable assemblies. Add_1100M_AssemblyShippingLabel builds one list from the non-removed
' level-2 assemblies of sliding-door windows plus the common top-level assemblies, then picks a
' crate for each entry from the first window's frame-setup answer.
' CreateMiscAssembliesForAssemblyLevelShipping copies flagged parts into new assemblies, marks
' each original with a "RemoveAssembly" instruction and gives each new assembly a routing derived
' from its source assembly. MoveSlideWorksCratePartToCrate1 uses CopyBOMParts to copy the first
' crate-type part into another assembly, marking the original the same way. A "RemoveAssembly"
' instruction is the shared marker: the loops that gather assemblies or parts test for it by name
' and skip whatever carries it.
Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic.ApplicationServices

Imports ZALDETIA.ComponentItem
Imports TormeVex
Imports TormeVex.EnumLibrary
Imports TormeVex.LanguageLibrary
Imports ZALDETIA.PartItem
Imports WeltaRia
Imports APCSProLib
Imports ZALDETIA.ProductValidation
Imports ZALDETIA.ProductValidation.Rules
Imports ZALDETIA.ScheduleTemplate
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.PartItem.Requirements
Imports TormeVex.Scheduling

Imports Microsoft.VisualBasic.Strings

' ====================================================================================
Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary
    ' ====================================================================================

    Private Sub Add_1100M_AssemblyShippingLabel(ByVal Common As Object)
        '1100K Code Add Mod3013

        Dim crateNum As Integer

        ' Common is typed Object, so Windows and MultiLevelBOM are resolved late-bound at run
        ' time. Only the first window's frame-assembly answer is read, and it decides the crate
        ' for every assembly in the list.
        Dim currentFrameSetup As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Frame Assembly", True)

        ' This flag also comes from the first window only, while the gathering loop below tests
        ' each window separately.
        Dim isSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(Common.Windows(0))

        ' Starts as "Crate 1" and is overwritten with the crate chosen for each frame-type
        ' assembly, so stationary fixed panels handled later go into whatever crate the last
        ' frame-type assembly got.
        Dim currentlabel As String = "Crate 1"

        Dim bomlist As New TormeVex.MultilevelBomList 'sliding doors would list the parts from the Slide Works Crate at the window assembly level, this code makes sure those parts on the window level are listed on the Crate 1 level

        ' Sliding-door level-2 assemblies are added before the common assemblies, so they are
        ' labelled first and can set currentlabel before the common assemblies are handled.
        For Each w As ParadigmPlus.AWindow In Common.Windows
            If CSSharedFunctions.CC_IsSlidingDoor(w) Then
                For Each prntwindowasm As TormeVex.MultilevelBom In w.MultiLevelBOM
                    For Each assy As TormeVex.MultilevelBom In prntwindowasm
                        If assy.Instructions("RemoveAssembly") Is Nothing Then
                            bomlist.Add(assy)
                        End If
                    Next
                Next
            End If
        Next

        ' The common top-level assemblies follow, except the parent instructions assembly, which
        ' never receives a shipping label here.
        For Each windowasm As TormeVex.MultilevelBom In Common.MultiLevelBOM
            If windowasm.Name <> "Parent Window Assembly Instructions" Then
                bomlist.Add(windowasm)
            End If
        Next

        ' The fallback branch increments before use, so the first assembly that gets its own crate
        ' is "Crate 2", the next "Crate 3", and so on.
        crateNum = 1

        For Each ma As TormeVex.MultilevelBom In bomlist
            Dim asmName As String = ma.Name
            ' Any name containing "Extension Jamb" is normalised only for matching. ma.Name is
            ' still used for the description and sort key.
            If ma.Name.Contains("Extension Jamb") Then
                asmName = "Extension Jambs"
            End If
            Select Case asmName
                ' Frame-type assemblies share one crate decision and then skip the panel logic
                ' below through Continue For.
                Case "Frame", "Exterior Casing/Accessories", "Interior Casing/Accessories", "Extension Jambs", "Accessory Pack"  'Prod 4136 Change - Accessory Pack
                    Dim crate As String = currentlabel
                    ' An exact "Frame Setup" answer wins for any door. For sliding doors, "Setup"
                    ' is tested before "Knocked Down", so an answer that contains both words
                    ' yields "Frame Setup". For example, "Frame Setup - Panel(s) Installed" on a
                    ' sliding door gives "Frame Setup". If nothing matches, the assembly keeps
                    ' currentlabel.
                    If currentFrameSetup = "Frame Setup" Then
                        crate = "Frame Setup"
                    ElseIf isSlidingDoor = True Then
                        If currentFrameSetup.Contains("Setup") Then
                            crate = "Frame Setup"
                        ElseIf currentFrameSetup.Contains("Knocked Down") Then
                            crate = "Frame Knocked Down"
                        End If
                    End If
                    currentlabel = crate
                    AddNewAssemblyInstruction(ma, "1100K - Assembly Shipping Label", crate)

                    ' Casings and extension jambs are never described as "Complete Unit". Frame
                    ' and Accessory Pack are, when the panels are installed.
                    Dim completeunit As Boolean = True
                    Select Case asmName
                        Case "Exterior Casing/Accessories", "Interior Casing/Accessories", "Extension Jambs"
                            completeunit = False
                    End Select
                    If currentFrameSetup = "Frame Setup - Panel(s) Installed" And completeunit Then
                        AddNewAssemblyInstruction(ma, "Assembly Shipping Description", "Complete Unit")
                    Else
                        AddNewAssemblyInstruction(ma, "Assembly Shipping Description", ma.Name)
                    End If
                    AddNewAssemblyInstruction(ma, "Shipping Label Quantity", 1)

                    ' Sort keys put Frame at 1, exterior casing at 2, extension jambs at 3 and
                    ' Accessory Pack at 5. Any other name, such as "Interior Casing/Accessories",
                    ' falls through to 10.
                    Dim sortAssembly As Integer = 0
                    If ma.Name = "Frame" Then
                        sortAssembly = 1
                    ElseIf ma.Name = "Exterior Casing/Accessories" Then
                        sortAssembly = 2
                    ElseIf ma.Name.Contains("Extension Jamb") Then
                        sortAssembly = 3
                    ElseIf ma.Name.Contains("Screen") Then
                        sortAssembly = 4
                    ElseIf ma.Name = "Accessory Pack" Then  'Prod 4136 Change
                        sortAssembly = 5
                    Else
                        sortAssembly = 10
                    End If
                    AddNewAssemblyInstruction(ma, "Sort Assemblies", CStr(sortAssembly))

                    ' Skips the stationary-panel and crate-numbering logic, so frame-type
                    ' assemblies never consume a crate number.
                    Continue For

            End Select

            'Prod 3965 - Frame Setup - Stat Installed vs Frame Setup - Panel(s) Installed vs Frame Setup - Knocked Down.
            Dim isStationary As Boolean = (currentFrameSetup = "Frame Setup and Stationary Panel(s) Installed") Or _
                                          (currentFrameSetup = "Frame Setup - Stat Panel(s) Installed")

            ' The negated OrElse means: the Panel Operation instruction exists and its value is
            ' exactly "Fixed". Only fixed panels on a stationary setup share currentlabel and get
            ' a quantity of 1.
            If isStationary And Not (ma.Instructions("Panel Operation") Is Nothing OrElse ma.Instructions("Panel Operation").Value <> "Fixed") Then
                AddNewAssemblyInstruction(ma, "1100K - Assembly Shipping Label", currentlabel)
                AddNewAssemblyInstruction(ma, "Assembly Shipping Description", ma.Name)
                AddNewAssemblyInstruction(ma, "Shipping Label Quantity", 1)
            ElseIf currentFrameSetup = "Frame Setup - Panel(s) Installed" Then
                AddNewAssemblyInstruction(ma, "1100K - Assembly Shipping Label", "Crate 1")
                AddNewAssemblyInstruction(ma, "Shipping Label Quantity", 1)

                ' Loose handles and the screen variants count as separate items. A screen becomes
                ' part of the complete unit again only when its "Screen(s) Applied" instruction is
                ' "Yes". For example, "Screen w/Astragal" with "Yes" is described as "Complete
                ' Unit".
                Dim completeunit As Boolean = True
                Select Case ma.Name
                    Case "Loose Handle(s)", "Screen", "Screen w/Astragal", "Screen - w/Astragal"
                        completeunit = False
                        If ma.Name.Contains("Screen") AndAlso ma.Instructions("Screen(s) Applied") IsNot Nothing AndAlso ma.Instructions("Screen(s) Applied").Value = "Yes" Then
                            completeunit = True
                        End If
                End Select

                If currentFrameSetup = "Frame Setup - Panel(s) Installed" And completeunit Then
                    AddNewAssemblyInstruction(ma, "Assembly Shipping Description", "Complete Unit")
                Else
                    AddNewAssemblyInstruction(ma, "Assembly Shipping Description", ma.Name)
                End If
            Else
                ' Every other assembly gets its own numbered crate and its own name as the
                ' description, with no label quantity instruction added.
                crateNum += 1
                AddNewAssemblyInstruction(ma, "1100K - Assembly Shipping Label", "Crate " & crateNum)
                AddNewAssemblyInstruction(ma, "Assembly Shipping Description", ma.Name)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Copies only the first part whose Part Type resolves to "Crate", marks the source part with
    ''' the removal instruction and appends the copy to oCrateAssembly. If no part matches, nothing
    ''' changes.
    ''' </summary>
    Private Sub MoveSlideWorksCratePartToCrate1(ByVal oWindow As AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oCrateAssembly As TormeVex.MultilevelBom)
        ' One instruction instance is created per call and only its name is tested elsewhere in
        ' this code. The value is never read here.
        Dim oCrateInst As New TormeVex.MultilevelBomInstruction("RemoveAssembly", "#$%&%")

        For Each p As TormeVex.MultilevelBomPart In oAssembly.Parts
            If GetInstructionValues(p.Instructions("Part Type")) = "Crate" Then
                ' The copy is made before the marker is attached, and CopyBOMParts skips
                ' "RemoveAssembly" in any case, so the moved part stays live in the crate
                ' assembly.
                Dim newp As TormeVex.MultilevelBomPart = CopyBOMParts(New TormeVex.MultilevelBomPart, p)
                p.Instructions.Add(oCrateInst)
                oCrateAssembly.Parts.Add(newp)
                Exit For    'only one slide works crate in the assembly
            End If
        Next
    End Sub

    ''' <summary>
    ''' The passed-in part is replaced by a fresh instance on the first line, so the returned part
    ''' shares no object with the argument. Only the listed scalar properties and the instructions
    ''' are copied.
    ''' </summary>
    Private Function CopyBOMParts(ByVal oNewPart As TormeVex.MultilevelBomPart, ByVal oCopyPart As TormeVex.MultilevelBomPart) As TormeVex.MultilevelBomPart
        'called from call to MoveSlideWorksCratePartToCrate1

        oNewPart = New TormeVex.MultilevelBomPart
        oNewPart.Description = oCopyPart.Description
        oNewPart.ID = oCopyPart.ID
        oNewPart.IsReplacement = oCopyPart.IsReplacement
        oNewPart.LotNumber = oCopyPart.LotNumber
        oNewPart.Machine = oCopyPart.Machine
        oNewPart.NewLot = oCopyPart.NewLot
        oNewPart.Purchased = oCopyPart.Purchased
        oNewPart.SpecialOrder = oCopyPart.SpecialOrder
        oNewPart.Value = oCopyPart.Value
        oNewPart.WarehouseLocation = oCopyPart.WarehouseLocation
        oNewPart.WorkCenter = oCopyPart.WorkCenter

        ' An instruction is copied only when no instruction of the same name has been added yet,
        ' so with duplicate names the first one wins. "RemoveAssembly" is never copied, so a copy
        ' is never hidden by the source's marker.
        For Each oinst As TormeVex.MultilevelBomInstruction In oCopyPart.Instructions
            If oNewPart.Instructions(oinst.Name) Is Nothing And oinst.Name <> "RemoveAssembly" Then
                Dim instr As String = ""
                Dim instval As String = ""
                instr = oinst.Name
                instval = oinst.Value
                Dim oNewinst As New TormeVex.MultilevelBomInstruction(instr, instval)
                oNewPart.Instructions.Add(oNewinst)
            End If
        Next

        Return oNewPart

    End Function

    ''' <summary>
    ''' For each sliding-door window, runs three passes over every level-1 assembly: loose
    ''' astragals, then keepers, then handles. Each pass stops at the first level-2 assembly that
    ''' yields at least one flagged part. All three passes create a new assembly for each
    ''' non-removed level-2 assembly they visit, but keep it only if it received parts.
    ''' </summary>
    Private Sub CreateMiscAssembliesForAssemblyLevelShipping(ByVal Common As VSACommon)
        'For Bug 3195 - create the following assemblies if any loose parts are to be shipped for the selected units: astragals, keepers, handles
        Dim oRemove As New TormeVex.MultilevelBomInstruction("RemoveAssembly", "#$%&%")

        ' Windows that are not sliding doors are left untouched.
        For Each oWindow As AWindow In Common.Windows
            If CSSharedFunctions.CC_IsSlidingDoor(oWindow) Then
                Dim oMiscAssemblieList As New TormeVex.MultilevelBomList

                For Each oLev1Level As TormeVex.MultilevelBom In oWindow.MultiLevelBOM   'level 1 assembly
                    'For level 2 assemblies of the level 1 assembly - only one level 2 assembly will meet the following criteria to create the loose assemblies below
                    Dim AssyFound As Boolean = False
                    For Each oLev2Level As TormeVex.MultilevelBom In oLev1Level
                        ' Level-2 assemblies already marked for removal are not searched.
                        If oLev2Level.Instructions("RemoveAssembly") Is Nothing Then
                            'if loose astragal was selected for one of the parts within the assembly, create the assembly
                            Dim oLooseGlassAssy As New TormeVex.MultilevelBom("Loose Astragal", 1)
                            oLooseGlassAssy.Description = "Astragal"
                            Dim oLooseGlassAssyRouting As ArrayList = oLooseGlassAssy.Routing

                            For Each glassbyordplt As TormeVex.MultilevelBomPart In oLev2Level.Parts
                                ' A part qualifies only if its "Loose Astragal" instruction
                                ' exists, equals "Yes", and the part has not already been marked
                                ' for removal. This means a repeated call cannot move the same
                                ' part twice.
                                If Not glassbyordplt.Instructions("Loose Astragal") Is Nothing AndAlso glassbyordplt.Instructions("Loose Astragal").Value = "Yes" AndAlso glassbyordplt.Instructions("RemoveAssembly") Is Nothing Then
                                    Dim opart As New TormeVex.MultilevelBomPart(glassbyordplt.ID, glassbyordplt.Value)
                                    opart.Description = glassbyordplt.Description

                                    '25273 - if astragal is special order, retain on misc. assembly
                                    opart.SpecialOrder = glassbyordplt.SpecialOrder
                                    ' The new part keeps ID, Value, Description and SpecialOrder.
                                    ' Every instruction of the source is then copied through
                                    ' AddNewPartInstruction.
                                    oLooseGlassAssy.Parts.Add(opart)

                                    'copy all instructions to new part
                                    For Each oInst As TormeVex.MultilevelBomInstruction In glassbyordplt.Instructions
                                        AddNewPartInstruction(opart, oInst.Name, oInst.Value)
                                    Next

                                    ' The shared oRemove instance is attached to the original part
                                    ' so that later scans skip it.
                                    glassbyordplt.Instructions.Add(oRemove)
                                End If
                            Next

                            ' Routing, paint and lead-time instructions are added only when the
                            ' new assembly actually holds parts.
                            If oLooseGlassAssy.Parts.Count > 0 Then
                                For Each prntwindowasmassy As TormeVex.Scheduling.Workstation In oLev2Level.Routing
                                    ' The source assembly's stations are inherited, except any
                                    ' paint shop station and the patio sub-assembly station.
                                    ' Because And is used rather than AndAlso, both name tests
                                    ' always run.
                                    If Not prntwindowasmassy.Name.Contains("Manawa Paint Shop") And prntwindowasmassy.Name <> "Manawa Patio Sub Asmy" Then
                                        oLooseGlassAssyRouting.Add(prntwindowasmassy)
                                    End If
                                Next

                                CSSharedFunctions.BOM_AddRouteCodes(oLooseGlassAssyRouting, "Manawa Loose", 62, 0, 0)

                                'Jira 4562 - paint loose astragal
                                Dim stainColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating Color", True, "")
                                ' If the exterior coating colour is empty, the sash colour is used
                                ' instead.
                                If stainColor = "" Then
                                    stainColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating Sash Color", True, "")
                                End If

                                ' Painting is set up only for a real colour. Both an empty value
                                ' and "None" skip the paint label, the colour, the delivery target
                                ' and the paint shop route.
                                If stainColor <> "" And stainColor <> "None" Then
                                    AddNewAssemblyInstruction(oLooseGlassAssy, "1067M - Paint Label", "Astragal")
                                    AddNewAssemblyInstruction(oLooseGlassAssy, "Paint Shop-Color", stainColor)
                                    AddNewAssemblyInstruction(oLooseGlassAssy, "Paint Shop-Deliver To", "Shipping")
                                    '10419 - this allows this item to be painted in parallel and scheduled correctly in the lead time tool
                                    CSSharedFunctions.BOM_AddRouteCodes(oLooseGlassAssyRouting, "Manawa Paint Shop", 8, 0, 0)
                                End If

                                ' This runs after every route code has been added, so the paint
                                ' shop station, when present, also gets lead-time routing
                                ' instructions.
                                For Each station As TormeVex.Scheduling.Workstation In oLooseGlassAssyRouting
                                    AddLeadTimeRoutingInstructionsToAssemblies(Common, oWindow, oLooseGlassAssy, station.Description)
                                Next

                                'Prod 4136 - 10/28/2012
                                AddNewAssemblyInstruction(oLooseGlassAssy, "Work Center", "Loose Astragal")
                                AddNewAssemblyInstruction(oLooseGlassAssy, "Product Sequence", "Ship Loose Astragal")

                                oMiscAssemblieList.Add(oLooseGlassAssy)
                                ' Setting this flag ends the level-2 search for this level-1
                                ' assembly, so at most one astragal assembly is made per level-1
                                ' assembly.
                                AssyFound = True
                            End If
                        End If

                        If AssyFound Then Exit For
                    Next     'end of checking level 2 assemblies

                    ' Reset so that the keeper pass can search every level-2 assembly again.
                    AssyFound = False

                    'if keepers selected, loop through all level 2 assemblies to locate loose keepers and create a misc assy for these parts
                    For Each oLev2Level As TormeVex.MultilevelBom In oLev1Level
                        ' Same pattern as the astragal pass, keyed on the "Loose Keepers"
                        ' instruction, but with no paint step.
                        If oLev2Level.Instructions("RemoveAssembly") Is Nothing Then
                            Dim oLooseAstragalAssy As New TormeVex.MultilevelBom("Loose Keepers", 1)
                            oLooseAstragalAssy.Description = "Keepers"
                            Dim oLooseAstarglAssyRouting As ArrayList = oLooseAstragalAssy.Routing

                            For Each oBOMPart As TormeVex.MultilevelBomPart In oLev2Level.Parts
                                If Not oBOMPart.Instructions("Loose Keepers") Is Nothing AndAlso oBOMPart.Instructions("Loose Keepers").Value = "Yes" AndAlso oBOMPart.Instructions("RemoveAssembly") Is Nothing Then
                                    Dim opart As New TormeVex.MultilevelBomPart(oBOMPart.ID, oBOMPart.Value)
                                    opart.Description = oBOMPart.Description

                                    '25273 - if special order, retain on misc. assembly
                                    opart.SpecialOrder = oBOMPart.SpecialOrder
                                    oLooseAstragalAssy.Parts.Add(opart)

                                    'copy all instructions to new part
                                    For Each oInst As TormeVex.MultilevelBomInstruction In oBOMPart.Instructions
                                        AddNewPartInstruction(opart, oInst.Name, oInst.Value)
                                    Next

                                    ' Marking the keeper part here also hides it from the handle
                                    ' pass that follows.
                                    oBOMPart.Instructions.Add(oRemove)
                                End If
                            Next

                            If oLooseAstragalAssy.Parts.Count > 0 Then
                                For Each prntwindowasmassy As TormeVex.Scheduling.Workstation In oLev2Level.Routing
                                    If Not prntwindowasmassy.Name.Contains("Manawa Paint Shop") And prntwindowasmassy.Name <> "Manawa Patio Sub Asmy" Then
                                        oLooseAstarglAssyRouting.Add(prntwindowasmassy)
                                    End If
                                Next

                                CSSharedFunctions.BOM_AddRouteCodes(oLooseAstarglAssyRouting, "Manawa Loose", 62, 0, 0)

                                For Each station As TormeVex.Scheduling.Workstation In oLooseAstarglAssyRouting
                                    AddLeadTimeRoutingInstructionsToAssemblies(Common, oWindow, oLooseAstragalAssy, station.Description)
                                Next

                                'Prod 4136 - 10/28/2012
                                AddNewAssemblyInstruction(oLooseAstragalAssy, "Work Center", "Loose Keepers")
                                AddNewAssemblyInstruction(oLooseAstragalAssy, "Product Sequence", "Ship Loose Keepers")

                                oMiscAssemblieList.Add(oLooseAstragalAssy)
                                AssyFound = True
                            End If
                        End If

                        If AssyFound Then Exit For
                    Next     'end of checking level 2 assemblies

                    ' Reset so that the handle pass can search every level-2 assembly again.
                    AssyFound = False

                    'if handles selected, loop through all level 2 assemblies to locate loose handles and create a misc assy for these parts
                    For Each oLev2Level As TormeVex.MultilevelBom In oLev1Level
                        ' Same pattern as the keeper pass, keyed on the "Loose Handle"
                        ' instruction, and again with no paint step.
                        If oLev2Level.Instructions("RemoveAssembly") Is Nothing Then
                            Dim oLooseHandleAssy As New TormeVex.MultilevelBom("Loose Handle(s)", 1)
                            oLooseHandleAssy.Description = "Handle"
                            Dim oLooseHandleAssyRouting As ArrayList = oLooseHandleAssy.Routing

                            For Each oBOMPart As TormeVex.MultilevelBomPart In oLev2Level.Parts
                                If Not oBOMPart.Instructions("Loose Handle") Is Nothing AndAlso oBOMPart.Instructions("Loose Handle").Value = "Yes" AndAlso oBOMPart.Instructions("RemoveAssembly") Is Nothing Then
                                    Dim opart As New TormeVex.MultilevelBomPart(oBOMPart.ID, oBOMPart.Value)
                                    opart.Description = oBOMPart.Description

                                    '25273 - if special order, retain on misc. assembly
                                    opart.SpecialOrder = oBOMPart.SpecialOrder
                                    oLooseHandleAssy.Parts.Add(opart)

                                    'copy all instructions to new part
                                    For Each oInst As TormeVex.MultilevelBomInstruction In oBOMPart.Instructions
                                        AddNewPartInstruction(opart, oInst.Name, oInst.Value)
                                    Next

                                    oBOMPart.Instructions.Add(oRemove)
                                End If
                            Next

                            If oLooseHandleAssy.Parts.Count > 0 Then
                                For Each prntwindowasmassy As TormeVex.Scheduling.Workstation In oLev2Level.Routing
                                    If Not prntwindowasmassy.Name.Contains("Manawa Paint Shop") And prntwindowasmassy.Name <> "Manawa Patio Sub Asmy" Then
                                        oLooseHandleAssyRouting.Add(prntwindowasmassy)
                                    End If
                                Next

                                CSSharedFunctions.BOM_AddRouteCodes(oLooseHandleAssyRouting, "Manawa Loose", 62, 0, 0)

                                For Each station As TormeVex.Scheduling.Workstation In oLooseHandleAssyRouting
                                    AddLeadTimeRoutingInstructionsToAssemblies(Common, oWindow, oLooseHandleAssy, station.Description)
                                Next

                                'Prod 4136 - 10/28/2012
                                AddNewAssemblyInstruction(oLooseHandleAssy, "Work Center", "Loose Handle(s)")
                                AddNewAssemblyInstruction(oLooseHandleAssy, "Product Sequence", "Ship Loose Handle(s)")

                                oMiscAssemblieList.Add(oLooseHandleAssy)
                                AssyFound = True
                            End If
                        End If

                        If AssyFound Then Exit For
                    Next     'end of checking level 2 assemblies
                Next     'level 1 assembly loop

                ' The list collects the new assemblies from all level-1 assemblies, and every
                ' level-1 assembly then receives all of them. For example, two level-1 assemblies
                ' that each yield an astragal assembly each end up holding both astragal assembly
                ' objects.
                For Each oLev1Level As TormeVex.MultilevelBom In oWindow.MultiLevelBOM
                    For Each oMiscAssembly As TormeVex.MultilevelBom In oMiscAssemblieList
                        If oMiscAssembly.Parts.Count > 0 Then
                            oLev1Level.Add(oMiscAssembly)
                        End If
                    Next
                Next
            End If
        Next
    End Sub

End Class     'end of class BillOfMaterials_Routings_AssemblyInstructions
' ====================================================================================
' ====================================================================================
