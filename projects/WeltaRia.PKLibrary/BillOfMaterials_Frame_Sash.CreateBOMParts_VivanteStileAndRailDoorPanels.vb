' Builds the bill of materials for a stile-and-rail door panel assembly. It reads the unit's
' answers once at the start: hinging, architectural detail package, sash material, the
' sticking-width modification and panels wide. It then walks each slab of the unit, and the slab
' whose computed label matches the assembly's Panel Label gets assembly instructions. For that
' slab, each rail, stile, intermediate member and raised panel becomes a wood part with cut
' length, width, species, color and profile ID. For the same members it also requests
' weatherstrip, head cap, astragal and meeting-stile parts through CreatePartByLookup. Hinge code,
' panels-wide count and the assembly's name decide which of those extra parts appear.
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "Door Panel BOM Methods"

    ''' <summary>
    ''' Returns nothing and fills oPanelAssembly in place. oWindow supplies the answers read below
    ''' and the slab subunits walked by the outer loop. Member parts are appended to
    ''' oPanelAssembly.Parts, and oPanelAssembly is also the first argument of every
    ''' CreatePartByLookup call.
    ''' </summary>
    Private Sub CreateBOMParts_VivanteStileAndRailDoorPanels(ByVal oWindow As AWindow, ByVal oPanelAssembly As MultilevelBom)
        Dim bSingleSash As Boolean
        Dim bLeftSlab As Boolean
        Dim bRightSlab As Boolean
        Dim iPanelNumber As Integer
        Dim sPanelNumber As String
        Dim sInstructionValue As String

        Dim sExteriorArchitecturalDetailPackage As String
        Dim sBeadArchitecturalDetailPackage As String
        Dim sAstragalArchitecturalDetailPackage As String
        Dim nUnitsWide As Single
        Dim bCC_IsExteriorDoor As Boolean
        Dim oSubUnit As WeltaRia.Window
        Dim oAllSlabSubUnits As WindowList
        Dim oAdditionalSlabSubUnit As Window

        Dim sInteriorSpeciesFinish As String = Nothing
        Dim sExteriorSpeciesFinish As String = Nothing
        Dim sExteriorFilmColor As String = Nothing
        Dim sReturnedSpecies As String = Nothing
        Dim sProductSequenceCode As String = Nothing
        Dim sWeatherStripingColor As String = Nothing
        Dim sDoorHardware As String = ""
        Dim sHingeDirection As String = ""
        Dim sPanelThickness As String = ""
        Dim sOperation As String = Nothing
        Dim sSashMaterial As String = Nothing
        Dim bStandardStickingWidth As Boolean = False
        Dim oStickingWidthDimension As WeltaRia.Dimension = Nothing
        Dim nPartWidth As Single = 0.0
        Dim nddlSplitAstragal As Single = 0.0

        '================================================
        ' Get necessary datapoints
        '================================================
        sExteriorFilmColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Weatherstrip Color", True, "")
        ' Computed once for the unit and passed unchanged as the sequence code to every
        ' CreatePartByLookup call in the loops below.
        sProductSequenceCode = CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)

        sDoorHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True, "")

        ' The hinge code steers most branches below. "S" sets the single-sash flag, "SS" marks a
        ' Left Slab or Right Slab pair, and "AR"/"AL" select the astragal or meeting-stile parts
        ' when two panels wide. Contains("S") is also used, so both "S" and "SS" pick the
        ' 7226/7227 head rail and stile profiles.
        sHingeDirection = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        sPanelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True, "")
        sOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")
        ' Only the exact value "Wood" changes the color string built after the species finishes
        ' are read; any other material leaves it as the interior finish alone.
        sSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
        sReturnedSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Species", True, "")

        nddlSplitAstragal = 0.0
        bCC_IsExteriorDoor = CC_IsExteriorDoor(oWindow)
        ' Both finishes come from the panel's species/finish description and are later combined
        ' into sWeatherStripingColor, which becomes the Color instruction on every member part.
        sInteriorSpeciesFinish = GetSpeciesFinishColorDescription(oWindow, "Panel", "Interior", True).ColorFinish
        sExteriorSpeciesFinish = GetSpeciesFinishColorDescription(oWindow, "Panel", "Exterior", True).ColorFinish
        '================================================

        sExteriorArchitecturalDetailPackage = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Architectural Detail Package", True, "")
        sBeadArchitecturalDetailPackage = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Architectural Detail Package", True, "")
        sAstragalArchitecturalDetailPackage = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Architectural Detail Package", True, "")
        ' All three package variables start from the same unit-level answer. Only "Specify" or
        ' "Custom" replaces each one with its own detail question, so exterior sticking, glazing
        ' bead and astragal can then differ. For example, Specify with exterior sticking
        ' Traditional and astragal Cosmopolitan gives rail and stile profiles from the Traditional
        ' set and astragal 7127. Any package other than Traditional or Cosmopolitan leaves the
        ' later profile IDs empty.
        If (sExteriorArchitecturalDetailPackage = "Specify" Or sExteriorArchitecturalDetailPackage = "Custom") Then
            sExteriorArchitecturalDetailPackage = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Exterior Sticking Architectural Detail", True, "")
            sBeadArchitecturalDetailPackage = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Glazing Bead Architectural Detail", True, "")
            sAstragalArchitecturalDetailPackage = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Astragal Architectural Detail", True, "")
        End If
        ' Example: interior finish Natural with exterior finish Primed gives "Natural/Primed" for
        ' Wood sash, and just "Natural" for any other sash material.
        sWeatherStripingColor = sInteriorSpeciesFinish
        If sSashMaterial = "Wood" Then
            sWeatherStripingColor = sWeatherStripingColor & "/" & sExteriorSpeciesFinish
        End If
        nPartWidth = 0.0
        bStandardStickingWidth = False
        ' The flag is True only when the dimension exists, is visible, has a visible current
        ' answer, and that answer's backend name is exactly "Yes". Later it is the only way a
        ' Standard Width instruction can become "False".
        oStickingWidthDimension = oWindow.Dimensions("Modify Stiles and Rails")
        If oStickingWidthDimension IsNot Nothing AndAlso oStickingWidthDimension.Visible AndAlso
           oStickingWidthDimension.CurrentAnswer IsNot Nothing AndAlso
           oStickingWidthDimension.CurrentAnswer.Visible AndAlso
           oStickingWidthDimension.CurrentAnswerBackendName = "Yes" Then
            bStandardStickingWidth = True
        End If
        ' If the unit has no parent windowset or no "Number of Panels Wide" question, nUnitsWide
        ' stays at its default of 0. Then neither the one-wide nor the two-wide weatherstrip
        ' branch runs, and stile profiles go through the multi-wide chain instead of the one-wide
        ' test.
        If oWindow.ParentWindowset IsNot Nothing AndAlso
            oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
            nUnitsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If
        ' The assembly name is compared with the literal strings "Panel 1" and "Panel 2" to choose
        ' which members get meeting-stile weatherstrip when the unit is two panels wide.
        sPanelNumber = oPanelAssembly.Name
        iPanelNumber = 0
        '================================================
        ' Add General assembly instructions
        '================================================
        For Each oSubUnit In oWindow.SubUnits.GetByType(SubUnitTypes.Slab)
            ' These flags are recomputed for each slab. bLeftSlab and bRightSlab need hinging "SS"
            ' and the exact slab name. With SS the Left Slab gets bLeftSlab True, while with AR or
            ' AL all three flags stay False.
            bSingleSash = (sHingeDirection = "S")
            bLeftSlab = (oSubUnit.SubUnitName = "Left Slab") And (sHingeDirection = "SS")
            bRightSlab = (oSubUnit.SubUnitName = "Right Slab") And (sHingeDirection = "SS")
            ' The counter advances for every slab visited, including slabs whose label does not
            ' match below. The designation therefore follows slab order, so the second slab is
            ' "P2" even if it is the only one that matches.
            iPanelNumber = iPanelNumber + 1

            ' Add AssemblyInstruction for the Panel Label.
            AddPanelLabelInstruction(oWindow, oSubUnit, oPanelAssembly)

            ' Add the additional instructions since these sash doors are just handed, and the Hinge Direction is correct.
            If (oPanelAssembly.Instructions("Panel Label") IsNot Nothing) AndAlso
                (oPanelAssembly.Instructions("Panel Label").Value = GetPanelLabelValueForSlabSubUnits(oWindow, oSubUnit, oPanelAssembly)) Then
                ' Reached only when the assembly's Panel Label equals the label computed for this
                ' slab, so slabs belonging to other panel assemblies add nothing here. The label
                ' instruction must be added just above, before this comparison reads it back.
                AddSlabAssemblyInstructions(oSubUnit, oPanelAssembly)

                AddSpeciesFinishAssemblyInstructions_DoorPanels(oSubUnit, oPanelAssembly)

                ' The designation is "P" followed by the slab's position in the outer loop, such
                ' as "P1" or "P3".
                AddNewAssembyInstruction(oPanelAssembly, "Panel Designation", "P" & iPanelNumber)
                ' Go through all subunits of the Unit, and add a corresponding part for each of the required parts.
                oAllSlabSubUnits = GetAllSlabSubUnits(oSubUnit)
                ' Walks every subunit of the matching slab. Each member that passes the name
                ' filter below produces one MultilevelBomPart plus any weatherstrip, cap or
                ' astragal parts its type and position call for.
                For Each oAdditionalSlabSubUnit In oAllSlabSubUnits
                    ' Only these exact subunit names become parts. A name outside this list, for
                    ' example "Intermediate Rail 4", is skipped entirely, including its
                    ' weatherstrip.
                    Select Case oAdditionalSlabSubUnit.SubUnitName
                        Case "Head Rail",
                            "Sill Rail",
                            "Left Stile",
                            "Right Stile",
                            "Intermediate Rail 1",
                            "Intermediate Rail 2",
                            "Intermediate Rail 3",
                            "Intermediate Stile 1",
                            "Intermediate Stile 2",
                            "Intermediate Stile 3",
                            "Intermediate Stile 4",
                            "Wood Panel"
                        Case Else
                            ' This SubUnit does not need a part, so continue with the next one.
                            Continue For
                    End Select

                    Dim bCreatePartBool As Boolean = True
                    If bCreatePartBool Then
                        ' The part is constructed with the raw subunit name and quantity argument
                        ' 1. Only its Description and Part Description instruction are renamed, so
                        ' code that looks up the part by name still sees "Head Rail" or "Sill
                        ' Rail".
                        Dim oPanelPart As New MultilevelBomPart(oAdditionalSlabSubUnit.SubUnitName, 1)
                        'Rename Part Description to match P&O changes. New rail part description will be Top Rail for Head Rail and Bottom Rail for Sill Rail, rather than Head Rail and Sill Rail
                        Dim sPartDescription = oAdditionalSlabSubUnit.SubUnitName
                        ' Head Rail is described as "Top Rail" and Sill Rail as "Bottom Rail". The
                        ' head and sill branches below set the same Description again.
                        If sPartDescription = "Head Rail" Then
                            sPartDescription = "Top Rail"
                        End If
                        If sPartDescription = "Sill Rail" Then
                            sPartDescription = "Bottom Rail"
                        End If
                        oPanelPart.Description = sPartDescription

                        AddNewPartInstruction(oPanelPart, "Part Description", sPartDescription)

                        ' Species, color and finish are copied from the assembly-level
                        ' instructions only when they exist, so each member part carries the same
                        ' values as its panel and omits any the assembly lacks.
                        If oPanelAssembly.Instructions("Panel Species") IsNot Nothing Then
                            AddNewPartInstruction(oPanelPart, "Panel Species", oPanelAssembly.Instructions("Panel Species").Value)
                        End If
                        If oPanelAssembly.Instructions("Interior Species") IsNot Nothing Then
                            AddNewPartInstruction(oPanelPart, "Interior Species", oPanelAssembly.Instructions("Interior Species").Value)
                        End If

                        If oPanelAssembly.Instructions("Exterior Species") IsNot Nothing Then
                            AddNewPartInstruction(oPanelPart, "Exterior Species", oPanelAssembly.Instructions("Exterior Species").Value)
                        End If

                        If oPanelAssembly.Instructions("Exterior Color") IsNot Nothing Then
                            AddNewPartInstruction(oPanelPart, "Exterior Color", oPanelAssembly.Instructions("Exterior Color").Value)
                        End If
                        If oPanelAssembly.Instructions("Interior Finish") IsNot Nothing Then
                            AddNewPartInstruction(oPanelPart, "Interior Finish", oPanelAssembly.Instructions("Interior Finish").Value)
                        End If

                        ' This section of code handles all the common instructions.
                        Select Case oAdditionalSlabSubUnit.SubUnitType
                            Case SubUnitTypes.Rail, SubUnitTypes.AdditionalRail
                                ' Reset to 0 for every rail, so each rail's cut length below
                                ' equals its dimension value exactly.
                                nddlSplitAstragal = 0
                                Select Case oAdditionalSlabSubUnit.SubUnitType
                                    Case SubUnitTypes.Rail
                                        If Not bLeftSlab Then
                                            ' On any slab other than the Left Slab of an SS pair,
                                            ' the cut length is the subunit's Rail Length
                                            ' dimension; this covers both the head rail and the
                                            ' sill rail.
                                            AddNewPartInstruction(oPanelPart, "Cut Length", nddlSplitAstragal + GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Rail Length"))
                                        Else
                                            ' Populate the cut length of Head Rail in the BOM.
                                            Dim sStartX As Single = 0.0
                                            Dim sEndX As Single = 0.0
                                            Dim iPanelCount As Integer = 0
                                            ' On the Left Slab of an SS pair, the length is
                                            ' measured from panel geometry instead. The first
                                            ' panel supplies StartX and the second supplies EndX,
                                            ' and any further panels are ignored. Panels are
                                            ' gathered from oWindow, the whole unit, not from the
                                            ' current slab. Example: first StartX 3.0 and second
                                            ' EndX 70.0 give 70.0 - 3.0 + 0.5 = 67.5.
                                            For Each oPanelInSlab As AWindow In GetAllSubUnitsInSlabByType(oWindow, SubUnitTypes.Panel)
                                                iPanelCount = iPanelCount + 1
                                                If (iPanelCount = 1) Then
                                                    sStartX = oPanelInSlab.StartX
                                                ElseIf iPanelCount = 2 Then
                                                    sEndX = oPanelInSlab.EndX
                                                End If
                                            Next
                                            ' With only one panel found, sEndX stays 0.0, so the
                                            ' value written is 0.5 minus the first panel's StartX.
                                            AddNewPartInstruction(oPanelPart, "Cut Length", sEndX - sStartX + 0.5)
                                        End If
                                    Case SubUnitTypes.AdditionalRail
                                        AddNewPartInstruction(oPanelPart, "Cut Length", nddlSplitAstragal + GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Intermediate Rail Length"))
                                End Select

                                ' The panel sticking width is copied to rails here and to stiles
                                ' and intermediate stiles below, but not to wood panels.
                                If oPanelAssembly.Instructions("Panel Sticking Width") IsNot Nothing Then
                                    AddNewPartInstruction(oPanelPart, "Panel Sticking Width", oPanelAssembly.Instructions("Panel Sticking Width").Value)
                                End If

                                ' Add instructions specific to the absolute Head and Sill Rail.
                                If oAdditionalSlabSubUnit.SubUnitName = "Head Rail" Then
                                    ' The Overall Rail Width dimension is written twice: once
                                    ' under its own key and once as the generic Part Width. Both
                                    ' the head and sill branches write Part Width this way.
                                    AddNewPartInstruction(oPanelPart, "Overall Rail Width", GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Overall Rail Width"))
                                    nPartWidth = GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Overall Rail Width")
                                    AddNewPartInstruction(oPanelPart, "Part Width", nPartWidth)
                                    AddNewPartInstruction(oPanelPart, "Part Type", "Rail")
                                    AddNewPartInstruction(oPanelPart, "Part Orientation", "Head Rail")
                                    oPanelPart.Description = "Top Rail"
                                    If oAdditionalSlabSubUnit.Dimensions("Rail Width") IsNot Nothing AndAlso
                                        oAdditionalSlabSubUnit.Dimensions("Rail Width").CurrentAnswer IsNot Nothing Then
                                        'This is for consistency. Now the Stile and Rail widths will be both listed as Rail/Stile Width.
                                        AddNewPartInstruction(oPanelPart, "Rail Width", oAdditionalSlabSubUnit.Dimensions("Rail Width").CurrentAnswer.DisplayName)
                                        ' this instruction value will be used to create part level instruction "Nominal Stile/Rail Width"
                                        'based on it's value face plates (lock or hinge plate) will be added to the rail or stile.

                                        AddNominalStileRailWidthPartInstruction(oPanelPart, oAdditionalSlabSubUnit.Dimensions("Rail Width").CurrentAnswer.DisplayName)

                                        ' Standard Width is "True" unless stiles and rails were
                                        ' modified and the width's display name lacks "Standard".
                                        ' Example: modification Yes with display name "5 1/2 in"
                                        ' gives "False"; with modification not Yes, it stays
                                        ' "True" for any width.
                                        sInstructionValue = "True"
                                        If (bStandardStickingWidth) AndAlso ((oAdditionalSlabSubUnit.Dimensions("Rail Width").CurrentAnswer.DisplayName.Contains("Standard")) = False) Then
                                            sInstructionValue = "False"
                                        End If
                                        AddNewPartInstruction(oPanelPart, "Standard Width", sInstructionValue)

                                    End If
                                ElseIf oAdditionalSlabSubUnit.SubUnitName = "Sill Rail" Then
                                    ' Mirrors the head rail branch, but with orientation "Bottom
                                    ' Rail" and no profile-independent differences in the width
                                    ' handling.
                                    AddNewPartInstruction(oPanelPart, "Overall Rail Width", GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Overall Rail Width"))
                                    nPartWidth = GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Overall Rail Width")
                                    AddNewPartInstruction(oPanelPart, "Part Width", nPartWidth)
                                    AddNewPartInstruction(oPanelPart, "Part Type", "Rail")
                                    AddNewPartInstruction(oPanelPart, "Part Orientation", "Bottom Rail")
                                    oPanelPart.Description = "Bottom Rail"
                                    If oAdditionalSlabSubUnit.Dimensions("Rail Width") IsNot Nothing AndAlso
                                        oAdditionalSlabSubUnit.Dimensions("Rail Width").CurrentAnswer IsNot Nothing Then
                                        AddNewPartInstruction(oPanelPart, "Rail Width", oAdditionalSlabSubUnit.Dimensions("Rail Width").CurrentAnswer.DisplayName)
                                        ' this instruction value will be used to create part level instruction "Nominal Stile/Rail Width"
                                        'based on it's value face plates (lock or hinge plate) will be added to the rail or stile.
                                        AddNominalStileRailWidthPartInstruction(oPanelPart, oAdditionalSlabSubUnit.Dimensions("Rail Width").CurrentAnswer.DisplayName)
                                        sInstructionValue = "True"
                                        If (bStandardStickingWidth) AndAlso ((oAdditionalSlabSubUnit.Dimensions("Rail Width").CurrentAnswer.DisplayName.Contains("Standard")) = False) Then
                                            sInstructionValue = "False"
                                        End If
                                        AddNewPartInstruction(oPanelPart, "Standard Width", sInstructionValue)
                                    End If

                                ElseIf oAdditionalSlabSubUnit.SubUnitName.Contains("Intermediate Rail") Then
                                    ' Add instructions specific to the additional rails.
                                    AddNewPartInstruction(oPanelPart, "Overall Intermediate Rail Width", GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Overall Intermediate Rail Width"))
                                    ' Matched by Contains, so any name holding "Intermediate Rail"
                                    ' that passed the filter lands here. Its description stays the
                                    ' full subunit name, for example "Intermediate Rail 2".
                                    nPartWidth = GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Overall Intermediate Rail Width")
                                    AddNewPartInstruction(oPanelPart, "Part Width", nPartWidth)
                                    AddNewPartInstruction(oPanelPart, "Part Type", "Intermediate Rail")
                                    AddNewPartInstruction(oPanelPart, "Part Orientation", "Intermediate Rail")
                                    oPanelPart.Description = oAdditionalSlabSubUnit.SubUnitName
                                    If oAdditionalSlabSubUnit.Dimensions("Intermediate Rail Width") IsNot Nothing AndAlso
                                        oAdditionalSlabSubUnit.Dimensions("Intermediate Rail Width").CurrentAnswer IsNot Nothing Then
                                        AddNewPartInstruction(oPanelPart, "Intermediate Rail Width", oAdditionalSlabSubUnit.Dimensions("Intermediate Rail Width").CurrentAnswer.DisplayName)
                                        AddNominalStileRailWidthPartInstruction(oPanelPart, oAdditionalSlabSubUnit.Dimensions("Intermediate Rail Width").CurrentAnswer.DisplayName)
                                        sInstructionValue = "True"
                                        If (bStandardStickingWidth) AndAlso ((oAdditionalSlabSubUnit.Dimensions("Intermediate Rail Width").CurrentAnswer.DisplayName.Contains("Standard")) = False) Then
                                            sInstructionValue = "False"
                                        End If
                                        AddNewPartInstruction(oPanelPart, "Standard Width", sInstructionValue)
                                    End If
                                End If

                            Case SubUnitTypes.Stile
                                Dim dEndX As Single = 0.0
                                Dim dStartX As Single = 0.0

                                ' Add the geometric instructions.
                                If Not bLeftSlab Then
                                    ' On any slab other than the Left Slab of an SS pair, every
                                    ' stile is cut to its Stile Length dimension.
                                    AddNewPartInstruction(oPanelPart, "Cut Length", GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Stile Length"))
                                Else
                                    ' Populate the cut length of Stile in the BOM.
                                    If oAdditionalSlabSubUnit.SubUnitName = "Right Stile" Then

                                        Dim dStartY As Single = 0.0
                                        Dim dEndY As Single = 0.0
                                        ' Only the Right Stile of the SS Left Slab is sized from
                                        ' the unit's panels. The first panel sets dEndX to its
                                        ' EndX minus 0.5, and each later panel sets dStartX to its
                                        ' StartX plus 0.5 and takes the gap as width. Example:
                                        ' EndX 20.0 and next StartX 22.0 give 19.5 and 22.5, so
                                        ' nPartWidth is 3.0.
                                        For Each oPanelInSlab As AWindow In GetAllSubUnitsInSlabByType(oWindow, SubUnitTypes.Panel)
                                            dStartY = oPanelInSlab.StartY
                                            dEndY = oPanelInSlab.EndY

                                            If dEndX = 0.0 Then
                                                dEndX = oPanelInSlab.EndX - 0.5
                                            Else
                                                dStartX = oPanelInSlab.StartX + 0.5
                                                nPartWidth = dStartX - dEndX
                                            End If
                                        Next

                                        ' The cut length uses the StartY and EndY of the last
                                        ' panel visited. Example: StartY 2.0 and EndY 80.0 give
                                        ' 78.5.
                                        AddNewPartInstruction(oPanelPart, "Cut Length", dEndY - dStartY + 0.5)

                                    Else
                                        AddNewPartInstruction(oPanelPart, "Cut Length", GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Stile Length"))
                                    End If
                                End If

                                ' Add the width instructions.
                                AddNewPartInstruction(oPanelPart, "Overall Stile Width", GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Overall Stile Width"))
                                ' For the SS Left Slab's Right Stile, Part Width is the gap from
                                ' the loop above. If fewer than two panels were found, nPartWidth
                                ' still holds the value left by the previous member. Every other
                                ' stile uses Overall Stile Width.
                                If (bLeftSlab And oAdditionalSlabSubUnit.SubUnitName = "Right Stile") Then
                                    AddNewPartInstruction(oPanelPart, "Part Width", nPartWidth)
                                Else
                                    nPartWidth = GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Overall Stile Width")
                                    AddNewPartInstruction(oPanelPart, "Part Width", nPartWidth)
                                End If

                                If oPanelAssembly.Instructions("Panel Sticking Width") IsNot Nothing Then
                                    AddNewPartInstruction(oPanelPart, "Panel Sticking Width", oPanelAssembly.Instructions("Panel Sticking Width").Value)
                                End If

                                AddNewPartInstruction(oPanelPart, "Part Type", "Stile")
                                ' The orientation is the stile's own subunit name, such as "Left
                                ' Stile" or "Right Stile", unlike rails, which use fixed strings.
                                AddNewPartInstruction(oPanelPart, "Part Orientation", oAdditionalSlabSubUnit.SubUnitName)
                                ' Add the specific width-based instructions.
                                If oAdditionalSlabSubUnit.Dimensions("Stile Width") IsNot Nothing AndAlso
                                oAdditionalSlabSubUnit.Dimensions("Stile Width").CurrentAnswer IsNot Nothing Then
                                    AddNewPartInstruction(oPanelPart, "Stile Width", oAdditionalSlabSubUnit.Dimensions("Stile Width").CurrentAnswer.DisplayName)
                                    AddNominalStileRailWidthPartInstruction(oPanelPart, oAdditionalSlabSubUnit.Dimensions("Stile Width").CurrentAnswer.DisplayName)
                                    sInstructionValue = "True"
                                    If (bStandardStickingWidth) AndAlso ((oAdditionalSlabSubUnit.Dimensions("Stile Width").CurrentAnswer.DisplayName.Contains("Standard")) = False) Then
                                        sInstructionValue = "False"
                                    End If
                                    AddNewPartInstruction(oPanelPart, "Standard Width", sInstructionValue)
                                End If

                            ' Intermediate stiles take width and cut length from their own
                            ' dimensions on every slab, with no panel-geometry case.
                            Case SubUnitTypes.AdditionalStile
                                ' Add instructions specific to the additional stiles.

                                AddNewPartInstruction(oPanelPart, "Overall Intermediate Stile Width", GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Overall Intermediate Stile Width"))
                                nPartWidth = GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Overall Intermediate Stile Width")
                                AddNewPartInstruction(oPanelPart, "Part Width", nPartWidth)

                                ' The cut length comes from the Intermediate Stile Length
                                ' dimension regardless of hinging or slab.
                                AddNewPartInstruction(oPanelPart, "Cut Length", GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Intermediate Stile Length"))

                                If oPanelAssembly.Instructions("Panel Sticking Width") IsNot Nothing Then
                                    AddNewPartInstruction(oPanelPart, "Panel Sticking Width", oPanelAssembly.Instructions("Panel Sticking Width").Value)
                                End If

                                AddNewPartInstruction(oPanelPart, "Part Type", "Intermediate Stile")
                                AddNewPartInstruction(oPanelPart, "Part Orientation", "Intermediate Stile")
                                oPanelPart.Description = oAdditionalSlabSubUnit.SubUnitName
                                If oAdditionalSlabSubUnit.Dimensions("Intermediate Stile Width") IsNot Nothing AndAlso
                                    oAdditionalSlabSubUnit.Dimensions("Intermediate Stile Width").CurrentAnswer IsNot Nothing Then
                                    AddNewPartInstruction(oPanelPart, "Intermediate Stile Width", oAdditionalSlabSubUnit.Dimensions("Intermediate Stile Width").CurrentAnswer.DisplayName)
                                    AddNominalStileRailWidthPartInstruction(oPanelPart, oAdditionalSlabSubUnit.Dimensions("Intermediate Stile Width").CurrentAnswer.DisplayName)
                                    sInstructionValue = "True"
                                    If (bStandardStickingWidth) AndAlso ((oAdditionalSlabSubUnit.Dimensions("Intermediate Stile Width").CurrentAnswer.DisplayName.Contains("Standard")) = False) Then
                                        sInstructionValue = "False"
                                    End If
                                    AddNewPartInstruction(oPanelPart, "Standard Width", sInstructionValue)
                                End If

                            Case SubUnitTypes.WoodPanel
                                ' A wood panel records width and height, and its Cut Length
                                ' repeats the height. It gets no Part Orientation or Standard
                                ' Width instruction, and no profile is chosen for it below.
                                AddNewPartInstruction(oPanelPart, "Panel Width", GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Wood Panel Width"))
                                AddNewPartInstruction(oPanelPart, "Panel Height", GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Wood Panel Height"))
                                AddNewPartInstruction(oPanelPart, "Cut Length", GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Wood Panel Height"))
                                AddNewPartInstruction(oPanelPart, "Part Type", "Raised Panel")
                        End Select

                        ' Add the general product definition instructions.
                        AddNewPartInstruction(oPanelPart, "Part Class", "Wood Part")
                        ' Every member of the slab receives the same color string built before the
                        ' loop.
                        AddNewPartInstruction(oPanelPart, "Color", sWeatherStripingColor)

                        ' Determine the profile
                        Dim sProfileId As String = ""
                        Dim dProfileWidth As Single = 0.0
                        Select Case oAdditionalSlabSubUnit.SubUnitType
                            Case SubUnitTypes.Rail
                                ' Only Rail and Stile set dProfileWidth. It is 23/32 less than the
                                ' slab width here, for example 36 gives 35.28125. For all other
                                ' member types it stays 0.0 and no B5068 is added for them.
                                dProfileWidth = oSubUnit.Width - 0.71875
                                ' Head and sill rail profiles depend on whether the hinge code
                                ' contains "S". Example: hinging "AR" with Traditional gives 7203
                                ' for the head rail and 7208 for the sill rail, while "SS" with
                                ' Traditional gives 7226 and 7212.
                                If oAdditionalSlabSubUnit.SubUnitName = "Head Rail" Then
                                    If (sHingeDirection.Contains("S") = False) Then
                                        If sExteriorArchitecturalDetailPackage = "Traditional" Then
                                            sProfileId = "7203"
                                        ElseIf sExteriorArchitecturalDetailPackage = "Cosmopolitan" Then
                                            sProfileId = "7213"
                                        End If
                                    Else
                                        If sExteriorArchitecturalDetailPackage = "Traditional" Then
                                            sProfileId = "7226"
                                        ElseIf sExteriorArchitecturalDetailPackage = "Cosmopolitan" Then
                                            sProfileId = "7227"
                                        End If
                                    End If
                                ElseIf oAdditionalSlabSubUnit.SubUnitName = "Sill Rail" Then
                                    ' Sill rail profile table: no "S" in the hinge code gives
                                    ' 7208/7218, otherwise 7212/7222, each as
                                    ' Traditional/Cosmopolitan.
                                    If (sHingeDirection.Contains("S") = False) Then
                                        If sExteriorArchitecturalDetailPackage = "Traditional" Then
                                            sProfileId = "7208"
                                        ElseIf sExteriorArchitecturalDetailPackage = "Cosmopolitan" Then
                                            sProfileId = "7218"
                                        End If
                                    Else
                                        If sExteriorArchitecturalDetailPackage = "Traditional" Then
                                            sProfileId = "7212"
                                        ElseIf sExteriorArchitecturalDetailPackage = "Cosmopolitan" Then
                                            sProfileId = "7222"
                                        End If
                                    End If
                                End If
                            Case SubUnitTypes.Stile
                                ' Stiles use the slab height rather than its width, so a slab 80
                                ' high gives 79.28125.
                                dProfileWidth = oSubUnit.Height - 0.71875

                                ' These values are read from the assembly's instructions. The
                                ' stile whose name equals the Lock Stile Location value is the one
                                ' treated as the lock stile in the tests below.
                                Dim sLockSide As String = GetInstructionValues(oPanelAssembly.Instructions("Panel Hinging"))
                                Dim sAstragalLocation As String = GetInstructionValues(oPanelAssembly.Instructions("Astragal Location"))
                                Dim sExteriorLocation As String = GetInstructionValues(oPanelAssembly.Instructions("Lock Stile Location"))


                                ' One panel wide: the lock stile gets 7204/7214. Any other stile
                                ' gets 7226/7227 when the hinge code contains "S", otherwise
                                ' 7203/7213.
                                If (nUnitsWide = 1) Then
                                    If (sExteriorLocation = oAdditionalSlabSubUnit.SubUnitName) Then
                                        If sExteriorArchitecturalDetailPackage = "Traditional" Then
                                            sProfileId = "7204"
                                        ElseIf sExteriorArchitecturalDetailPackage = "Cosmopolitan" Then
                                            sProfileId = "7214"
                                        End If
                                    Else
                                        If sHingeDirection.Contains("S") Then
                                            If sExteriorArchitecturalDetailPackage = "Traditional" Then
                                                sProfileId = "7226"
                                            ElseIf sExteriorArchitecturalDetailPackage = "Cosmopolitan" Then
                                                sProfileId = "7227"
                                            End If
                                        Else
                                            If sExteriorArchitecturalDetailPackage = "Traditional" Then
                                                sProfileId = "7203"
                                            ElseIf sExteriorArchitecturalDetailPackage = "Cosmopolitan" Then
                                                sProfileId = "7213"
                                            End If
                                        End If
                                    End If
                                ElseIf (sExteriorLocation = oAdditionalSlabSubUnit.SubUnitName) Then

                                    ' Multi-wide lock stile: 7205/7215 when the astragal is on a
                                    ' different stile, 7206/7216 when the astragal is on this same
                                    ' stile.
                                    If (sAstragalLocation <> oAdditionalSlabSubUnit.SubUnitName) Then

                                        If sExteriorArchitecturalDetailPackage = "Traditional" Then
                                            sProfileId = "7205"
                                        ElseIf sExteriorArchitecturalDetailPackage = "Cosmopolitan" Then
                                            sProfileId = "7215"
                                        End If

                                    Else

                                        If sExteriorArchitecturalDetailPackage = "Traditional" Then
                                            sProfileId = "7206"
                                        ElseIf sExteriorArchitecturalDetailPackage = "Cosmopolitan" Then
                                            sProfileId = "7216"
                                        End If

                                    End If

                                ElseIf oSubUnit.SubUnitName = "Left Slab" And oAdditionalSlabSubUnit.SubUnitName = "Right Stile" Then

                                    ' Multi-wide, not the lock stile: the Left Slab's Right Stile
                                    ' gets 7209/7219. This test compares only slab and stile names
                                    ' and does not consider the hinge code.
                                    If sExteriorArchitecturalDetailPackage = "Traditional" Then
                                        sProfileId = "7209"
                                    ElseIf sExteriorArchitecturalDetailPackage = "Cosmopolitan" Then
                                        sProfileId = "7219"
                                    End If

                                Else
                                    ' All remaining stiles fall back to the same hinge-based pair
                                    ' used for one-wide non-lock stiles.
                                    If sHingeDirection.Contains("S") Then
                                        If sExteriorArchitecturalDetailPackage = "Traditional" Then
                                            sProfileId = "7226"
                                        ElseIf sExteriorArchitecturalDetailPackage = "Cosmopolitan" Then
                                            sProfileId = "7227"
                                        End If
                                    Else
                                        If sExteriorArchitecturalDetailPackage = "Traditional" Then
                                            sProfileId = "7203"
                                        ElseIf sExteriorArchitecturalDetailPackage = "Cosmopolitan" Then
                                            sProfileId = "7213"
                                        End If
                                    End If
                                End If
                            ' Intermediate rails and stiles share one profile pair and, unlike
                            ' rails and stiles, get no dProfileWidth, so no B5068 panel
                            ' weatherstrip is added for them.
                            Case SubUnitTypes.AdditionalRail, SubUnitTypes.AdditionalStile
                                If sExteriorArchitecturalDetailPackage = "Traditional" Then
                                    sProfileId = "7210"
                                ElseIf sExteriorArchitecturalDetailPackage = "Cosmopolitan" Then
                                    sProfileId = "7220"
                                End If

                        End Select

                        ' Add the general product definition instructions.
                        AddNewPartInstruction(oPanelPart, "Profile", sProfileId)

                        ' When no profile matched, the Profile instruction is still added with an
                        ' empty value and the part's ID is left as the constructor set it.
                        If (sProfileId <> "") Then
                            oPanelPart.ID = sProfileId
                        End If

                        Dim oInstructionList As MultilevelBomInstructionList
                        oInstructionList = New MultilevelBomInstructionList
                        '============================================================================
                        ' Meeting stile weatherstrip
                        '============================================================================
                        If (bSingleSash = True Or bLeftSlab = True Or bRightSlab = True) Then
                            ' Runs only for S hinging or for either slab of an SS pair. When one
                            ' panel wide, the head rail gets PE035 cut to oWindow.Width - 3.53125,
                            ' mitered 45/45. For example, a unit 36 wide gives 32.46875.
                            If nUnitsWide = 1 Then
                                If (oAdditionalSlabSubUnit.SubUnitName = "Head Rail") Then
                                    oInstructionList.Add(New MultilevelBomInstruction("Profile", "PE035"))
                                    oInstructionList.Add(New MultilevelBomInstruction("Cut Length", oWindow.Width - 3.53125))
                                    oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 1", 45))
                                    oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 2", 45))
                                    CreatePartByLookup(oPanelAssembly, "Weatherstrip", "PE035", "PE035", "Stationary Sash Extrusion", 1, "", "Stationary Sash Extrusion", sProductSequenceCode, oInstructionList, Nothing)
                                ElseIf (oAdditionalSlabSubUnit.SubUnitName = "Left Stile") Or (oAdditionalSlabSubUnit.SubUnitName = "Right Stile") Then
                                    oInstructionList.Add(New MultilevelBomInstruction("Profile", "PE035"))
                                    ' Each outer stile's PE035 is the slab height plus 0.375,
                                    ' mitered at one end and square at the other. Example: height
                                    ' 80 gives 80.375.
                                    oInstructionList.Add(New MultilevelBomInstruction("Cut Length", oSubUnit.Height + 0.375))
                                    oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 1", 45))
                                    oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 2", 90))
                                    CreatePartByLookup(oPanelAssembly, "Weatherstrip", "PE035", "PE035", "Stationary Sash Extrusion", 1, "", "Stationary Sash Extrusion", sProductSequenceCode, oInstructionList, Nothing)
                                ElseIf (oAdditionalSlabSubUnit.SubUnitName = "Sill Rail") Then
                                    oInstructionList.Add(New MultilevelBomInstruction("Profile", "PE017"))
                                    ' The sill gets a different profile, PE017, cut square at both
                                    ' ends. Example: unit width 36 gives 36 - 3.875 = 32.125.
                                    oInstructionList.Add(New MultilevelBomInstruction("Cut Length", oWindow.Width - 3.875))
                                    oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 1", 90))
                                    oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 2", 90))
                                    CreatePartByLookup(oPanelAssembly, "Weatherstrip", "PE017", "PE017", "Stationary Sash Extrusion", 1, "", "Stationary Sash Extrusion", sProductSequenceCode, oInstructionList, Nothing)
                                End If
                            ElseIf nUnitsWide = 2 Then
                                ' Two panels wide: the assembly named "Panel 1" gets head, left
                                ' stile and sill strips, and "Panel 2" gets only the right stile
                                ' strip. Any other assembly name gets none.
                                If (sPanelNumber = "Panel 1") Then
                                    If (oAdditionalSlabSubUnit.SubUnitName = "Head Rail") Then
                                        oInstructionList.Add(New MultilevelBomInstruction("Profile", "PE035"))
                                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", oWindow.Width - 3.53125))
                                        oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 1", 45))
                                        oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 2", 45))
                                        CreatePartByLookup(oPanelAssembly, "Weatherstrip", "PE035", "PE035", "Stationary Sash Extrusion", 1, "", "Stationary Sash Extrusion", sProductSequenceCode, oInstructionList, Nothing)
                                    ElseIf (oAdditionalSlabSubUnit.SubUnitName = "Left Stile") Then
                                        oInstructionList.Add(New MultilevelBomInstruction("Profile", "PE035"))
                                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", oSubUnit.Height + 0.375))
                                        oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 1", 45))
                                        oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 2", 90))
                                        CreatePartByLookup(oPanelAssembly, "Weatherstrip", "PE035", "PE035", "Stationary Sash Extrusion", 1, "", "Stationary Sash Extrusion", sProductSequenceCode, oInstructionList, Nothing)
                                    ElseIf (oAdditionalSlabSubUnit.SubUnitName = "Sill Rail") Then
                                        oInstructionList.Add(New MultilevelBomInstruction("Profile", "PE017"))
                                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", oWindow.Width - 3.875))
                                        oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 1", 90))
                                        oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 2", 90))
                                        CreatePartByLookup(oPanelAssembly, "Weatherstrip", "PE017", "PE017", "Stationary Sash Extrusion", 1, "", "Stationary Sash Extrusion", sProductSequenceCode, oInstructionList, Nothing)
                                    End If
                                ElseIf (sPanelNumber = "Panel 2") Then
                                    If (oAdditionalSlabSubUnit.SubUnitName = "Right Stile") Then
                                        oInstructionList.Add(New MultilevelBomInstruction("Profile", "PE035"))
                                        oInstructionList.Add(New MultilevelBomInstruction("Cut Length", oSubUnit.Height + 0.375))
                                        oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 1", 45))
                                        oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 2", 90))
                                        CreatePartByLookup(oPanelAssembly, "Weatherstrip", "PE035", "PE035", "Stationary Sash Extrusion", 1, "", "Stationary Sash Extrusion", sProductSequenceCode, oInstructionList, Nothing)
                                    End If
                                End If
                            End If
                        End If
                        '=======================================  Done with meeting stile weatherstrip.
                        '===========================================================
                        ' Horizontal or Vertical Weatherstrip
                        '===========================================================
                        Dim BPartBool As Boolean = True
                        ' On the Right Slab of an SS pair, the head rail, sill rail and left stile
                        ' parts are not added to the assembly. Their weatherstrip and cap lookups
                        ' below still run.
                        If (bRightSlab = True) And (oAdditionalSlabSubUnit.SubUnitName = "Head Rail" Or oAdditionalSlabSubUnit.SubUnitName = "Sill Rail") Then
                            BPartBool = False
                        ElseIf bRightSlab = True And oAdditionalSlabSubUnit.SubUnitName = "Left Stile" Then
                            BPartBool = False
                        End If

                        If (BPartBool = True) Then
                            oPanelAssembly.Parts.Add(oPanelPart)
                        End If

                        ' Every rail and stile that reaches this point gets a B5068 panel weatherstrip,
                        ' whether or not its part was kept above.
                        If dProfileWidth > 0.0 Then
                            oInstructionList.Add(New MultilevelBomInstruction("Profile", "B5068"))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", dProfileWidth))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 1", 45))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 2", 45))
                            CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5068", "B5068", "Panel Weatherstrip", 1, "", "Panel Weatherstrip", sProductSequenceCode, oInstructionList, Nothing)
                        End If

                        '============================================================================
                        ' Exterior head rail cap
                        '============================================================================
                        If (oAdditionalSlabSubUnit.SubUnitName = "Head Rail") Then
                            ' Every head rail that passes the filter gets a PE033 cap cut to the
                            ' slab width with square ends, whatever the hinging or panel count.
                            oInstructionList.Add(New MultilevelBomInstruction("Profile", "PE033"))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Length", oSubUnit.Width))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 1", 90))
                            oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 2", 90))
                            CreatePartByLookup(oPanelAssembly, "Weatherstrip", "PE033", "PE033", "Panel Weatherstrip", 1, "", "Panel Weatherstrip", sProductSequenceCode, oInstructionList, Nothing)
                        End If

                        If nUnitsWide = 2 Then  ' ELSE single sash and nUnitsWide = 1
                            ' VB's And binds tighter than Or, so this is two complete cases. The
                            ' first is the Left Slab's Right Stile with AR hinging. The second is
                            ' the Right Slab's Left Stile with AL hinging.
                            If (oSubUnit.SubUnitName = "Left Slab") And (sHingeDirection = "AR") And (oAdditionalSlabSubUnit.SubUnitName = "Right Stile") Or
                           (oSubUnit.SubUnitName = "Right Slab") And (sHingeDirection = "AL") And (oAdditionalSlabSubUnit.SubUnitName = "Left Stile") Then
                                '==================================================================
                                ' Astragal AR/AL hung doors.
                                '==================================================================
                                sProfileId = ""
                                ' The astragal profile follows the astragal package, which can
                                ' differ from the sticking package when the package is Specify or
                                ' Custom; other values leave the ID empty.
                                If (sAstragalArchitecturalDetailPackage) = "Traditional" Then
                                    sProfileId = "7107"
                                ElseIf (sAstragalArchitecturalDetailPackage) = "Cosmopolitan" Then
                                    sProfileId = "7127"
                                End If
                                AddNewPartInstruction(oPanelPart, "Part Class", "Wood Part")
                                oInstructionList.Add(New MultilevelBomInstruction("Interior Species", sReturnedSpecies))
                                ' The astragal and its B5068 strip are both cut 1.71875 shorter
                                ' than the slab height. Example: height 80 gives 78.28125.
                                oInstructionList.Add(New MultilevelBomInstruction("Cut Length", oSubUnit.Height - 1.71875))
                                CreatePartByLookup(oPanelAssembly, "Wood Part", sProfileId, sProfileId, "Astragal", 1, "", "Astragal", sProductSequenceCode, oInstructionList, Nothing)
                                '=================================================================================
                                '  Astragal Weatherstrip, Parts use Part Class = Weatherstrip
                                '=================================================================================
                                oInstructionList.Add(New MultilevelBomInstruction("Profile", "B5068"))
                                oInstructionList.Add(New MultilevelBomInstruction("Cut Length", oSubUnit.Height - 1.71875))
                                oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 1", 90))
                                oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 2", 90))
                                CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5068", "B5068", "Astragal Weatherstrip", 1, "", "Astragal Weatherstrip", sProductSequenceCode, oInstructionList, Nothing)
                                '================================================================================
                                ' Meeting stile weatherstrip for AR/AL doors (inactive leaf)
                                '=================================================================================
                            ElseIf (oSubUnit.SubUnitName = "Left Slab") And (sHingeDirection = "AL") And (oAdditionalSlabSubUnit.SubUnitName = "Right Stile") Or
                                (oSubUnit.SubUnitName = "Right Slab") And (sHingeDirection = "AR") And (oAdditionalSlabSubUnit.SubUnitName = "Left Stile") Then
                                ' This handles the opposite pairing to the astragal case: the Left
                                ' Slab's Right Stile with AL, or the Right Slab's Left Stile with
                                ' AR. That stile gets a PE033 meeting-stile strip cut to the full
                                ' slab height with square ends.
                                oInstructionList.Add(New MultilevelBomInstruction("Profile", "PE033"))
                                oInstructionList.Add(New MultilevelBomInstruction("Cut Length", oSubUnit.Height))
                                oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 1", 90))
                                oInstructionList.Add(New MultilevelBomInstruction("Cut Angle 2", 90))
                                CreatePartByLookup(oPanelAssembly, "Weatherstrip", "PE033", "PE033", "Meeting Stile Weatherstrip Primary", 1, "", "Meeting Stile Weatherstrip Primary", sProductSequenceCode, oInstructionList, Nothing)
                            End If
                        End If

                        '============================================================================
                        ' Intermediate rails  
                        '============================================================================
                        Select Case oAdditionalSlabSubUnit.SubUnitName
                            Case "Intermediate Rail 1", "Intermediate Rail 2", "Intermediate Rail 3"
                                ' Only the three named intermediate rails are located. A zero or
                                ' negative location adds no instruction.
                                Dim nIntermediateRailHeight As Single = GetSubunitDimensionFloatValue(oAdditionalSlabSubUnit, "Intermediate Rail Location from Bottom of Slab")

                                If nIntermediateRailHeight > 0.0 Then
                                    ' The location is rounded to the nearest 1/64 and written as a
                                    ' fraction with an inch mark appended. Note that the
                                    ' instruction key includes a trailing space.
                                    Dim sDimension As String = GeneralMath.ConvertDecimalToFraction(nIntermediateRailHeight, 0.015625F, GeneralMath.RoundDirection.Nearest) & """"
                                    AddNewPartInstruction(oPanelPart, "Locate at ", sDimension)
                                End If
                        End Select
                    End If
                Next
            End If
        Next
    End Sub


#End Region

End Class
