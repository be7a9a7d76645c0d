' Adds routing instructions to a multilevel bill of materials for one window unit: packing-list
' groups for loose-shipped parts, swing-door frame, sill and astragal instructions, per-part sill
' material operations, and swing-door transom instructions. The three routines that take an
' assembly recurse depth-first: each one tags the current assembly and its direct parts, then
' calls itself on every child assembly, so the whole tree below the starting assembly is covered
' unless a routine leaves early. Inputs come from unit questions read through
' GetQuestionCurrentBackEndValue, from instructions already present on assemblies and parts, and
' from the window's series name. Results are written only through AddNewAssemblyInstruction and
' AddNewPartInstruction. The two sill-part routines each handle a single part passed in and do not
' recurse.
Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region " CSI.1171W "
    ''' <summary>
    ''' Walks the assembly tree depth-first and gives loose-shipped parts a VistaLuxe
    ''' packing-list group. Parts whose Part Type is "Threshold" get no group.
    ''' </summary>
    Private Sub Add_1171W_VistaLuxePartsPackingList(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)
        Dim oPart As CommonLibrary.MultilevelBomPart
        Dim strAssemblyName As String
        Dim strPartClass As String
        Dim strPartType As String
        Dim strPartPackingGroup As String
        Dim oChildAssembly As CommonLibrary.MultilevelBom

        ' Only the direct parts of this assembly are grouped here. Child assemblies are handled by
        ' the recursive loop below, after all of this level's parts are done.
        For Each oPart In oAssembly.Parts
            ' The instruction's presence is tested before its Value is read, so parts without a
            ' "Ship Loose" instruction are skipped. The match with "Yes" is exact and
            ' case-sensitive.
            If (Not oPart.Instructions("Ship Loose") Is Nothing) Then
                If oPart.Instructions("Ship Loose").Value = "Yes" Then
                    strAssemblyName = oAssembly.Name
                    strPartType = GetInstructionValues(oPart.Instructions("Part Type"))
                    strPartClass = GetInstructionValues(oPart.Instructions("Part Class"))
                    ' Thresholds are skipped entirely and get no packing-list instruction at all.
                    If strPartType <> "Threshold" Then
                        strPartPackingGroup = ""
                        ' Order matters: the three part types are tested first, then the assembly
                        ' name, then part class. A "Drip Cap" inside a casing assembly therefore
                        ' gets "40 Drip Cap", not "70". An "Exterior" wood part in "Frame" falls
                        ' through to "60 Wood Parts".
                        If strPartType = "Box Ladder" Then
                            strPartPackingGroup = "10 Box Ladder"
                        ElseIf strPartType = "Steel Stiffener" Then
                            strPartPackingGroup = "20 Steel Stiffener"
                        ElseIf strPartType = "Drip Cap" Then
                            strPartPackingGroup = "40 Drip Cap"
                        ElseIf strAssemblyName.Contains("Casing") Then
                            strPartPackingGroup = "70 Exterior Casing/Accessories"
                        ElseIf strPartClass = "Aluminum Extrusion" And strPartType.Contains("Exterior") Then
                            strPartPackingGroup = "30 Exterior Aluminum Extrusions"
                        ElseIf strPartClass = "Aluminum Extrusion" Then
                            strPartPackingGroup = "50 Interior Aluminum Extrusions"
                        ElseIf strPartClass = "Wood Part" Then
                            strPartPackingGroup = "60 Wood Parts"
                        Else
                            strPartPackingGroup = "80 Miscellaneous"
                        End If
                        If strPartPackingGroup <> "" Then AddNewPartInstruction(oPart, "1171W - VistaLuxe Parts Packing List", strPartPackingGroup)
                    End If
                End If
            End If
        Next

        ' Enumerating the assembly itself yields its child assemblies, and each child is grouped
        ' with the same rules.
        For Each oChildAssembly In oAssembly
            Add_1171W_VistaLuxePartsPackingList(oWindow, oChildAssembly)
        Next
    End Sub
#End Region

#Region " CSI.1173W "
    ''' <summary>
    ''' Recursively adds 1173W frame-assembly instructions and, for sills and astragals, the
    ''' 1174W/1180W/1174F/1180F and "Swing Door Sill Sequence" instructions, choosing text from the
    ''' assembly name, the series and the unit's Operation answer.
    ''' </summary>
    Private Sub Add_1173W_SwingDoorAssembly(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)
        Dim bSwingFramed As Boolean
        Dim bHerirage As Boolean
        Dim bClassic As Boolean
        Dim bPivotDoor As Boolean
        Dim bNonUltraVivante As Boolean
        Dim bVistaLuxe As Boolean
        Dim strUnitBuildOperation As String
        Dim strUnitType As String
        Dim strFrameType As String
        Dim strPanelOSM As String
        Dim strBoxSize As String
        Dim strGlassOSM As String
        Dim strUnitIndicator As String
        Dim strFrameOperation As String
        Dim strCasingType As String
        Dim strJambDepth As String
        Dim strSillOperation As String
        Dim strAstragalOperation As String
        Dim oPart As CommonLibrary.MultilevelBomPart
        Dim bSillAssemblyExists As Boolean
        Dim strProfile As String
        Dim bCommonLevelAssembly As Boolean
        Dim strSillName As String
        Dim strOverallBoxSize As String
        Dim iCount As Integer
        Dim oChild As CommonLibrary.MultilevelBomPart
        Dim strPartTypeSort As String
        Dim strPartProfile As String
        Dim oChildAssembly As CommonLibrary.MultilevelBom

        bSwingFramed = False
        bHerirage = False
        bClassic = False
        ' The Operation answer ("Inswing" or "Outswing") is compared exactly in the sill and
        ' astragal tables below. Any other value yields no sill or astragal sequence.
        strUnitBuildOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)
        ' The three series flags need exact name matches, but the Vivante flag only needs the
        ' series name to contain "Vivante".
        If oWindow.SeriesName.ToString() = "Ultra Series" Then bSwingFramed = True
        If oWindow.SeriesName.ToString() = "Heritage Series" Then bHerirage = True
        If oWindow.SeriesName.ToString() = "Classic Series" Then bClassic = True
        bNonUltraVivante = oWindow.SeriesName.ToString().Contains("Vivante")
        bVistaLuxe = oWindow.SeriesName.ToString() = "VistaLuxe Collection"
        bPivotDoor = CC_IsPivotDoor(oWindow)
        strUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        strFrameType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True)
        strPanelOSM = GetInstructionValues(oAssembly.Instructions("Panel OSM"))
        strBoxSize = GetInstructionValues(oAssembly.Instructions("Box Size"))
        strGlassOSM = GetInstructionValues(oAssembly.Instructions("Glass OSM"))
        strUnitIndicator = oWindow.VisualIndicator

        ' Radius-head or geometric component part kits of a glazing-bead frame type get no
        ' assembly instructions here. strFrameOperation is then never assigned, and because VB
        ' compares a Nothing string as equal to "", the frame block further down is skipped for
        ' them as well.
        If (CC_IsRadiusHead(oWindow) Or CC_IsGeometric(oWindow)) AndAlso strUnitType = "Component Part Kit" AndAlso strFrameType.Contains("Glazing Bead") Then
        Else

            strFrameOperation = ""
            ' Names are tested in this order, so a name containing "Frame" always takes the frame
            ' branch, even if it also contains "Sill" or "Astragal". Panel assemblies are matched
            ' only so that they keep an empty operation.
            If oAssembly.Name.Contains("Frame") Then
                strFrameOperation = "10 Unit " & strUnitIndicator & " - Frame Size " & strBoxSize
            ElseIf oAssembly.Name.StartsWith("Panel") Then
            ElseIf oAssembly.Name.StartsWith("Glass") Then
                ' Glass in sash-only or glass-only units gets no frame operation, while PDL
                ' assemblies are excluded only for sash-only units.
                If strUnitType <> "Sash Only" And strUnitType <> "Glass Only" Then
                    strFrameOperation = "25 Unit " & strUnitIndicator & " - " & oAssembly.Name & " - Glass Outside Measurement " & strGlassOSM
                End If
            ElseIf oAssembly.Name.Contains("PDL") Then
                If strUnitType <> "Sash Only" Then
                    strFrameOperation = "30 Unit " & strUnitIndicator & " - " & oAssembly.Name & " - Glass Outside Measurement " & strGlassOSM
                End If
            ElseIf oAssembly.Name = "Exterior Casing/Accessories" Then
                ' The casing and jamb answers are read from the window's ParentWrapping, not from
                ' the window itself.
                strCasingType = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
                strFrameOperation = "50 " & oAssembly.Name & " -  " & strCasingType
            ElseIf oAssembly.Name = "Extension Jambs" Then
                strJambDepth = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
                strFrameOperation = "60 " & oAssembly.Name & " -  " & strJambDepth
            ElseIf oAssembly.Name.StartsWith("Mull") Then
                strFrameOperation = "70 " & oAssembly.Name
            ElseIf oAssembly.Name.Contains("Sill") Then

                ' A VistaLuxe sill counts only if at least one part has no "Loose Sill Parts"
                ' instruction or has profile 4520 or 2714. The Or evaluates every operand, and
                ' Exit For stops at the first such part.
                If bVistaLuxe Then
                    bSillAssemblyExists = False
                    For Each oPart In oAssembly.Parts
                        strProfile = GetInstructionValues(oPart.Instructions("Profile"))
                        If oPart.Instructions("Loose Sill Parts") Is Nothing Or strProfile = "4520" Or strProfile = "2714" Then
                            bSillAssemblyExists = True
                            Exit For
                        End If
                    Next
                    ' Leaving here adds no frame instruction for this sill, and its child
                    ' assemblies are not visited either, because the recursive loop at the end is
                    ' skipped.
                    If Not bSillAssemblyExists Then Exit Sub
                End If

                ' "30 Sill" is kept as the frame operation even if no sill sequence is found
                ' below. The 1173W assembly instruction is still added later, but the part loop is
                ' skipped for it.
                strFrameOperation = "30 Sill"
                strSillOperation = ""
                ' Ultra is tested first, and Heritage and Classic share the 30 and 40 prefixes.
                ' VistaLuxe gets "50 VistaLuxe" whatever the operation. For example, Classic with
                ' "Outswing" gives "40 Classic Outswing", and Classic with any other operation
                ' gives "", so no sill instructions are added.
                If bSwingFramed And strUnitBuildOperation = "Inswing" Then
                    strSillOperation = "10 Ultra Inswing"
                ElseIf bSwingFramed And strUnitBuildOperation = "Outswing" Then
                    strSillOperation = "20 Ultra Outswing"
                ElseIf bHerirage And strUnitBuildOperation = "Inswing" Then
                    strSillOperation = "30 Heritage Inswing"
                ElseIf bHerirage And strUnitBuildOperation = "Outswing" Then
                    strSillOperation = "40 Heritage Outswing"
                ElseIf bClassic And strUnitBuildOperation = "Inswing" Then
                    strSillOperation = "30 Classic Inswing"
                ElseIf bClassic And strUnitBuildOperation = "Outswing" Then
                    strSillOperation = "40 Classic Outswing"
                ElseIf bVistaLuxe Then
                    strSillOperation = "50 VistaLuxe"
                End If

                If strSillOperation <> "" Then
                    ' Units whose series name does not contain "Vivante" get the W-coded sill
                    ' instructions. Vivante units take the F-coded branch below.
                    If Not bNonUltraVivante Then
                        bCommonLevelAssembly = False
                        strSillName = oAssembly.Name.ToString()

                        ' Only names of the form "Sill <number>" are checked for a common-level
                        ' assembly. For example, "Sill 2" becomes "2" after the replace, which is
                        ' numeric. "Sill Pan" becomes "Pan" and stays a per-unit sill.
                        If strSillName.StartsWith("Sill ") AndAlso IsNumeric(Replace(strSillName, "Sill ", "")) Then
                            bCommonLevelAssembly = BOM_CheckIfCommonLevelAssembly(oWindow.ParentCommon, oAssembly)
                        End If

                        ' A common-level sill is labelled as continuous with the overall box size.
                        ' Any other sill uses the unit indicator and this unit's own box size,
                        ' e.g. "30 Heritage Inswing A - Frame Size <box size>".
                        If bCommonLevelAssembly Then
                            strOverallBoxSize = GetInstructionValues(oAssembly.Instructions("Overall Box Size"))
                            AddNewAssemblyInstruction(oAssembly, "1174W - Swing Door Sill Assembly", strSillOperation & " Continuous Sill - Overall Frame Size " & strOverallBoxSize)
                            AddNewAssemblyInstruction(oAssembly, "1180W - Swing Door Sill Label", strSillOperation & " Continuous Sill - Overall Frame Size " & strOverallBoxSize)
                        Else
                            AddNewAssemblyInstruction(oAssembly, "1174W - Swing Door Sill Assembly", strSillOperation & " " & strUnitIndicator & " - Frame Size " & strBoxSize)
                            AddNewAssemblyInstruction(oAssembly, "1180W - Swing Door Sill Label", strSillOperation & " " & strUnitIndicator & " - Frame Size " & strBoxSize)
                        End If

                        If bPivotDoor Then AddNewAssemblyInstruction(oAssembly, "Sill Prep Notes", "Send to Machine Shop to route for Pivot Door Closure")
                    Else
                        ' On this branch the continuous sill is chosen only by the exact name
                        ' "Sill 1", with no common-level lookup.
                        If oAssembly.Name = "Sill 1" Then
                            strOverallBoxSize = GetInstructionValues(oAssembly.Instructions("Overall Box Size"))
                            AddNewAssemblyInstruction(oAssembly, "1174F - Sill Assembly", strSillOperation & " Continuous Sill - Overall Frame Size " & strOverallBoxSize)
                            AddNewAssemblyInstruction(oAssembly, "1180F - Sill Label", strSillOperation & " Continuous Sill - Overall Frame Size " & strOverallBoxSize)
                        Else
                            AddNewAssemblyInstruction(oAssembly, "1174F - Sill Assembly", strSillOperation & " " & strUnitIndicator & " - Frame Size " & strBoxSize)
                            AddNewAssemblyInstruction(oAssembly, "1180F - Sill Label", strSillOperation & " " & strUnitIndicator & " - Frame Size " & strBoxSize)
                        End If
                    End If

                    ' The sequence instruction is added once on both branches, carrying just the
                    ' series and operation text.
                    AddNewAssemblyInstruction(oAssembly, "Swing Door Sill Sequence", strSillOperation)
                End If
            ElseIf oAssembly.Name.Contains("Astragal") Then
                ' The astragal table repeats the sill table without a VistaLuxe row, so VistaLuxe
                ' astragals get neither 1177W nor a sequence instruction.
                strFrameOperation = "50 Astragal"
                strAstragalOperation = ""
                If bSwingFramed And strUnitBuildOperation = "Inswing" Then
                    strAstragalOperation = "10 Ultra Inswing"
                ElseIf bSwingFramed And strUnitBuildOperation = "Outswing" Then
                    strAstragalOperation = "20 Ultra Outswing"
                ElseIf bHerirage And strUnitBuildOperation = "Inswing" Then
                    strAstragalOperation = "30 Heritage Inswing"
                ElseIf bHerirage And strUnitBuildOperation = "Outswing" Then
                    strAstragalOperation = "40 Heritage Outswing"
                ElseIf bClassic And strUnitBuildOperation = "Inswing" Then
                    strAstragalOperation = "30 Classic Inswing"
                ElseIf bClassic And strUnitBuildOperation = "Outswing" Then
                    strAstragalOperation = "40 Classic Outswing"
                End If
                If strAstragalOperation <> "" Then
                    AddNewAssemblyInstruction(oAssembly, "1177W - Swing Door Astragal Assembly", oAssembly.Name)
                    AddNewAssemblyInstruction(oAssembly, "Swing Door Sill Sequence", strAstragalOperation)
                End If
            End If
        End If

        ' VistaLuxe units that are not complementary products get no 1173W frame or part
        ' instructions. Sill instructions added above stay in place, and the recursion below still
        ' runs.
        If bVistaLuxe And Not CC_IsComplementaryProducts(oWindow) Then
        Else
            If Not strFrameOperation = "" Then
                AddNewAssemblyInstruction(oAssembly, "1173W - Swing Door Frame Assembly", strFrameOperation)

                ' Sill and astragal assemblies get only the assembly-level 1173W instruction.
                ' Their parts are not numbered or tagged here.
                If Not strFrameOperation = "30 Sill" And Not strFrameOperation = "50 Astragal" Then
                    iCount = 0
                    ' iCount advances only for parts that receive instructions, so "Sort Parts"
                    ' numbers the kept parts 0, 1, 2… in collection order, with no gaps for
                    ' skipped parts.
                    For Each oChild In oAssembly.Parts
                        ' Loose-shipped exterior casing parts are left untagged. They are grouped
                        ' by the 1171W packing-list routine instead.
                        If oAssembly.Name = "Exterior Casing/Accessories" AndAlso GetInstructionValues(oChild.Instructions("Ship Loose")) = "Yes" Then
                        Else

                            ' The profile is read through GetInstructionValues before anyone
                            ' checks that the instruction exists. Its raw Value is used below only
                            ' inside the non-null branch.
                            strPartProfile = GetInstructionValues(oChild.Instructions("Profile"))

                            If strPartProfile = "BPT" Then
                                Continue For
                            End If

                            If oChild.ID = "Bradedor Labor" Or oChild.ID = "Bradedor Overhead" Then
                                Continue For
                            End If

                            ' The sort key is a letter for the assembly kind, then the assembly
                            ' name, then the profile. For example, profile 4520 in "Frame" gives
                            ' "A-Frame-4520", any part of "Mull 1" gives "D-Mull
                            ' Components-<profile>", and a part without a profile gives "F".
                            strPartTypeSort = ""
                            If Not oChild.Instructions("Profile") Is Nothing Then
                                If oAssembly.Name = "Frame" Then
                                    strPartTypeSort = strPartTypeSort & "A-" & oAssembly.Name
                                ElseIf oAssembly.Name.Contains("Extension Jamb") Then
                                    strPartTypeSort = strPartTypeSort & "B-" & oAssembly.Name
                                ElseIf oAssembly.Name = "Exterior Casing/Accessories" Or oAssembly.Name = "Interior Casing/Accessories" Then
                                    strPartTypeSort = strPartTypeSort & "C-" & oAssembly.Name
                                ElseIf oAssembly.Name.Contains("Mull ") Then
                                    strPartTypeSort = strPartTypeSort & "D-" & "Mull Components"
                                Else
                                    strPartTypeSort = strPartTypeSort & "E-" & oAssembly.Name
                                End If
                                strPartTypeSort = strPartTypeSort & "-" & oChild.Instructions("Profile").Value

                            ElseIf oChild.Instructions("Profile") Is Nothing Then
                                strPartTypeSort = strPartTypeSort & "F"
                            End If

                            AddNewPartInstruction(oChild, "Part Type Sort", strPartTypeSort)
                            AddNewPartInstruction(oChild, "Sort Parts", iCount)
                            iCount += 1
                            AddNewPartInstruction(oChild, "1173W - Swing Door Frame Assembly", strFrameOperation)
                        End If
                    Next
                End If
            End If
        End If

        ' Children are visited after this assembly's own instructions are written, and each child
        ' reads the same window-level answers again.
        For Each oChildAssembly In oAssembly
            Add_1173W_SwingDoorAssembly(oWindow, oChildAssembly)
        Next
    End Sub
#End Region

#Region " CSI.1174W "
    ''' <summary>
    ''' Tags one sill part with a 1174W material operation taken from its Part Class. Parts without
    ''' a Part Class instruction get nothing.
    ''' </summary>
    Private Sub Add_1174W_SwingDoorSillAssembly(ByVal oWindow As AWindow, ByRef oSillPart As CommonLibrary.MultilevelBomPart)
        Dim strUnitBuildOperation As String
        Dim bSwingFramed As Boolean
        Dim strUnitType As String
        Dim strFrameType As String
        Dim strPartClass As String
        Dim strSillOperation As String

        ' VistaLuxe sill parts that carry a "Loose Sill Parts" instruction are skipped. This
        ' matches the 1173W check, where such parts alone do not make a sill assembly count.
        If oWindow.SeriesName = "VistaLuxe Collection" And Not oSillPart.Instructions("Loose Sill Parts") Is Nothing Then
            Exit Sub
        End If

        strUnitBuildOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)
        bSwingFramed = False
        If oWindow.SeriesName.ToString() = "Ultra Series" Then bSwingFramed = True
        strUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        strFrameType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True)

        ' This is the same radius-head/geometric glazing-bead kit exclusion as in the frame
        ' routine, so such kits get no sill part operation.
        If (CC_IsRadiusHead(oWindow) Or CC_IsGeometric(oWindow)) AndAlso strUnitType = "Component Part Kit" AndAlso strFrameType.Contains("Glazing Bead") Then
        Else
            strSillOperation = ""
            If Not oSillPart.Instructions("Part Class") Is Nothing Then
                ' Only the exact class names map to Metal or Wood. Any other non-empty or empty
                ' class value present on the part becomes "30 Other".
                If oSillPart.Instructions("Part Class").Value = "Aluminum Extrusion" Then
                    strSillOperation = "10 Metal"
                ElseIf oSillPart.Instructions("Part Class").Value = "Wood Part" Then
                    strSillOperation = "20 Wood"
                Else
                    strSillOperation = "30 Other"
                End If
            End If
            If strSillOperation <> "" Then AddNewPartInstruction(oSillPart, "1174W - Swing Door Sill Assembly", strSillOperation)
        End If
    End Sub
#End Region

#Region " CSI.1174F "
    ''' <summary>
    ''' Tags one sill part with the F-coded sill operation. It uses the same Part Class mapping as
    ''' 1174W but has no VistaLuxe or glazing-bead exclusion.
    ''' </summary>
    Private Sub Add_1174F_SillAssembly(ByVal oWindow As AWindow, ByRef oSillPart As CommonLibrary.MultilevelBomPart)
        Dim strUnitBuildOperation As String
        Dim bSwingFramed As Boolean
        Dim strSillOperation As String

        strUnitBuildOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)
        bSwingFramed = False
        If oWindow.SeriesName.ToString() = "Ultra Series" Then bSwingFramed = True
        strSillOperation = ""

        ' A missing Part Class instruction leaves the operation empty, so the guarded add below
        ' writes nothing for that part.
        If Not oSillPart.Instructions("Part Class") Is Nothing Then
            If oSillPart.Instructions("Part Class").Value = "Aluminum Extrusion" Then
                strSillOperation = "10 Metal"
            ElseIf oSillPart.Instructions("Part Class").Value = "Wood Part" Then
                strSillOperation = "20 Wood"
            Else
                strSillOperation = "30 Other"
            End If
        End If

        If strSillOperation <> "" Then AddNewPartInstruction(oSillPart, "1174F - Sill Assembly", strSillOperation)
    End Sub
#End Region

#Region " CSI.1176W "
    ''' <summary>
    ''' Recursively adds 1176W transom-assembly instructions to each assembly and its parts, and
    ''' 1177W to astragals, building the text from the assembly name, box size, sash outside
    ''' measurements and jamb depth.
    ''' </summary>
    Private Sub Add_1176W_SwingDoorTransomAssembly(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)
        Dim strBoxSize As String
        Dim strJambDepth As String
        Dim strSashWidth As String
        Dim strSashHeight As String
        Dim strUnitIndicator As String
        Dim strFrameOperation As String
        Dim strCasingType As String
        Dim oParentAssembly As CommonLibrary.MultilevelBom
        Dim strTransomType As String
        Dim iCount As Integer
        Dim oPart As CommonLibrary.MultilevelBomPart
        Dim strPartType As String
        Dim strPartTypeSort As String
        Dim strPartOperation As String
        Dim oChildAssembly As CommonLibrary.MultilevelBom

        ' These values are read for every assembly, although each is used only by the branches
        ' named after it.
        strBoxSize = GetInstructionValues(oAssembly.Instructions("Box Size"))
        strSashWidth = GetInstructionValues(oAssembly.Instructions("Sash OSM Width (Fractional Inches)"))
        strSashHeight = GetInstructionValues(oAssembly.Instructions("Sash OSM Height (Fractional Inches)"))
        strJambDepth = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
        strUnitIndicator = oWindow.VisualIndicator
        strFrameOperation = ""
        ' Order matters: a name containing "Frame" wins over "Sash", and "Sash" wins over "Glass".
        ' For example, "Sash 1" with OSM 30 X 40 and unit A gives "20 Sash 1 - Unit A - Sash OSM
        ' 30 X 40".
        If oAssembly.Name.Contains("Frame") Then
            strFrameOperation = "10 Frame " & strUnitIndicator & " - Frame Size " & strBoxSize
        ElseIf oAssembly.Name.Contains("Sash") Then
            strFrameOperation = "20 " & oAssembly.Name & " - Unit " & strUnitIndicator & " - Sash OSM " & strSashWidth & " X " & strSashHeight
        ElseIf oAssembly.Name.Contains("Glass") Then
            ' Glass inside a sash takes its parent sash's operation text, so the glass and its
            ' sash share the same "20" operation and sort together. Glass with any other parent,
            ' or no parent, falls back to a text without OSM.
            oParentAssembly = BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
            If Not oParentAssembly Is Nothing AndAlso oParentAssembly.Name.Contains("Sash") Then
                strSashWidth = GetInstructionValues(oParentAssembly.Instructions("Sash OSM Width (Fractional Inches)"))
                strSashHeight = GetInstructionValues(oParentAssembly.Instructions("Sash OSM Height (Fractional Inches)"))
                strFrameOperation = "20 " & oParentAssembly.Name & " - Unit " & strUnitIndicator & " - Sash OSM " & strSashWidth & " X " & strSashHeight
            End If
            If strFrameOperation = "" Then strFrameOperation = "20 " & oAssembly.Name & " - Unit " & strUnitIndicator
        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Then
            strCasingType = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
            strFrameOperation = "50 " & oAssembly.Name & " -  " & strCasingType
        ElseIf oAssembly.Name = "Extension Jambs" Then
            strFrameOperation = "60 " & oAssembly.Name & " -  " & strJambDepth
        ElseIf oAssembly.Name.StartsWith("Mull") Then
            strFrameOperation = "70 " & oAssembly.Name
        ElseIf oAssembly.Name.Contains("PDL") Then
            strFrameOperation = "80 " & oAssembly.Name
        End If

        ' Astragals get both instructions with just their name, whatever the frame operation. An
        ' astragal name matches none of the branches above, so its parts are not tagged below.
        If oAssembly.Name.Contains("Astragal") Then
            AddNewAssemblyInstruction(oAssembly, "1176W - Swing Door Transom Assembly", oAssembly.Name)
            AddNewAssemblyInstruction(oAssembly, "1177W - Swing Door Astragal Assembly", oAssembly.Name)
        End If

        If Not strFrameOperation = "" Then
            AddNewAssemblyInstruction(oAssembly, "1176W - Swing Door Transom Assembly", strFrameOperation)

            iCount = 0
            For Each oPart In oAssembly.Parts
                ' Bradedor labour and overhead lines are excluded, and unlike the frame routine, a
                ' profile of "BPT" is not skipped here.
                If Not oPart.ID = "Bradedor Labor" And Not oPart.ID = "Bradedor Overhead" Then

                    ' Each part starts with the assembly's operation. Only a Transom Adapter in
                    ' "Frame" has it replaced below.
                    strPartOperation = strFrameOperation
                    strPartType = GetInstructionValues(oPart.Instructions("Part Type"))

                    ' Continue For skips before iCount is incremented, so skipped casing parts
                    ' leave no gap in the "Sort Parts" numbers.
                    If oAssembly.Name = "Exterior Casing/Accessories" AndAlso GetInstructionValues(oPart.Instructions("Ship Loose")) = "Yes" Then
                        Continue For
                    End If

                    strPartTypeSort = ""
                    If Not oPart.Instructions("Profile") Is Nothing Then
                        ' The sort-key letters and groups are the same as in the frame routine,
                        ' e.g. "A-Frame-<profile>", or "F" when there is no profile.
                        If oAssembly.Name = "Frame" Then
                            strPartTypeSort = strPartTypeSort & "A-" & oAssembly.Name
                            If strPartType = "Transom Adapter" Then 'let's kick transomadapter to the bottom of the pack
                                ' Only this part gets the "60" operation. The assembly
                                ' instruction above already went out with the "10" operation.
                                strPartOperation = "60 " & oAssembly.Name & " -  " & strJambDepth
                            End If
                        ElseIf oAssembly.Name.Contains("Extension Jamb") Then
                            strPartTypeSort = strPartTypeSort & "B-" & oAssembly.Name
                        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Or oAssembly.Name = "Interior Casing/Accessories" Then
                            strPartTypeSort = strPartTypeSort & "C-" & oAssembly.Name
                        ElseIf oAssembly.Name.Contains("Mull ") Then
                            strPartTypeSort = strPartTypeSort & "D-" & "Mull Components"
                        Else
                            strPartTypeSort = strPartTypeSort & "E-" & oAssembly.Name
                        End If
                        strPartTypeSort = strPartTypeSort & "-" & oPart.Instructions("Profile").Value
                    ElseIf oPart.Instructions("Profile") Is Nothing Then
                        strPartTypeSort = strPartTypeSort & "F"
                    End If

                    ' Each kept part gets three instructions in a fixed order: sort key, running
                    ' index, then its transom operation.
                    AddNewPartInstruction(oPart, "Part Type Sort", strPartTypeSort)
                    AddNewPartInstruction(oPart, "Sort Parts", iCount)
                    iCount += 1
                    AddNewPartInstruction(oPart, "1176W - Swing Door Transom Assembly", strPartOperation)
                End If
            Next
        End If

        ' Recursion always runs here, since this routine has no early exit, so every child
        ' assembly below is processed.
        For Each oChildAssembly In oAssembly
            Add_1176W_SwingDoorTransomAssembly(oWindow, oChildAssembly)
        Next
    End Sub
#End Region

End Class 'BillOfMaterials_Routings_AssemblyInstructions
