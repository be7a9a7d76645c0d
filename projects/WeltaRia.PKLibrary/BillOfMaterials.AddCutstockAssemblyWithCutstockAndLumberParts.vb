' Builds a "Cutstock" sub-assembly for one finished part and attaches it as a child of the
' finished-part assembly. It first settles the profile and may overwrite the cutstock template on
' the part and its assembly. It then copies a fixed set of assembly instructions and derives
' nominal thickness, interior and exterior species, quantity, routing and labels. Next it adds
' cutstock parts and uses their classes to set the finished class and the Fingerjoints flag, then
' picks lumber. Species orientation is worked out from the parts last. The finished part's
' description and species instructions may be rewritten along the way, so callers see those
' changes after the call.
Option Strict Off
Option Explicit On

Imports TormeVex

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region " AddCutstockAssemblyWithCutstockAndLumberParts "
    ''' <summary>
    ''' oParentAssembly is used only to build the cutstock description, and the new assembly is
    ''' attached to oFinishedPartAssembly only as the final step.
    ''' </summary>
    Private Sub AddCutstockAssemblyWithCutstockAndLumberParts(ByVal Common As ParadigmPlus.VSACommon, ByVal oFinishedPartAssembly As MultilevelBom, ByVal oFinishedPart As MultilevelBomPart, ByVal oParentAssembly As MultilevelBom, ByRef oTemplateInstructionList As MultilevelBomInstructionList)

        Dim bCutstockTemplatesIsVivante As Boolean = CC_IsVivante(Common.Windows(0))

        ' The profile falls back in order: the part ID, then the part's "Profile" instruction,
        ' then "Blank Profile" when the S2S schedule instruction is also present.
        Dim strProfile As String = oFinishedPart.ID
        If oFinishedPart.Instructions.Item("Profile") IsNot Nothing Then
            strProfile = oFinishedPart.Instructions.Item("Profile").Value
        End If
        ' This block runs before the instruction copy loop, so any "Cutstock Template" copied onto
        ' the cutstock assembly, and the template checks in the class logic further down, already
        ' see the blank template value.
        If oFinishedPart.Instructions.Item("1166W - S2S Schedule") IsNot Nothing And oFinishedPart.Instructions.Item("Blank Profile") IsNot Nothing Then
            strProfile = oFinishedPart.Instructions.Item("Blank Profile").Value
            If oFinishedPart.Instructions.Item("Blank Cutstock Template") IsNot Nothing Then
                If oFinishedPart.Instructions.Item("Cutstock Template") IsNot Nothing Then
                    oFinishedPart.Instructions.Item("Cutstock Template").Value = oFinishedPart.Instructions.Item("Blank Cutstock Template").Value
                End If

                If oFinishedPartAssembly.Instructions.Item("Cutstock Template") IsNot Nothing Then
                    oFinishedPartAssembly.Instructions.Item("Cutstock Template").Value = oFinishedPart.Instructions.Item("Blank Cutstock Template").Value
                End If
            End If
        End If

        Dim oCutstockAssembly As New MultilevelBom("Cutstock", 1)
        ' With parent "A1", finished-part assembly "Stile" and profile "1600", the description
        ' becomes "A1-Stile (1600) Cutstock".
        oCutstockAssembly.Description = oParentAssembly.Name + "-" + oFinishedPartAssembly.Name + " (" + strProfile + ") Cutstock"
        AddNewAssembyInstruction(oCutstockAssembly, "Profile", strProfile)
        Dim bIsLog As Boolean = False
        If strProfile = "1600" Then bIsLog = True
        Dim dblCutPartLength As Single = GetInstructionValues_Numeric(oFinishedPart.Instructions.Item("Cut Length (Rounded)"))
        Dim oPartInstructionList As New MultilevelBomInstructionList
        ' Only the whitelisted instruction names are carried from the finished-part assembly to
        ' the cutstock assembly. All other assembly instructions are left behind.
        For Each oInstruction As MultilevelBomInstruction In oFinishedPartAssembly.Instructions
            Select Case oInstruction.Name
                Case "Template Name", "Overall Cutstock Thickness", "Overall Cutstock Width", "Cutting Leadtime", "Cutstock Template", "Species Orientation (Finished Part)", "Species Orientation", "Manufacturing Process", "Profile Width from Drawing", "Cutstock Destination", "Leadtime Cutting"
                    AddNewAssembyInstruction(oCutstockAssembly, oInstruction.Name, oInstruction.Value)
                    oPartInstructionList.Add(oInstruction)
            End Select
        Next
        ' "3/4" stays the value when the thickness instruction is missing or not numeric, and in
        ' that case no nominal thickness instruction is added.
        Dim strOverallThickness As String = "3/4"
        If oCutstockAssembly.Instructions.Item("Overall Cutstock Thickness") IsNot Nothing AndAlso IsNumeric(oCutstockAssembly.Instructions.Item("Overall Cutstock Thickness").Value) Then
            ' The IsNumeric check above guards this implicit string-to-Single conversion, which
            ' Option Strict Off allows. The nominal lookup is always given "Pine" as the species,
            ' not the species resolved below.
            Dim sngOverallThickness As Single = oCutstockAssembly.Instructions.Item("Overall Cutstock Thickness").Value
            Dim strSpecies As String = "Pine"
            strOverallThickness = GetCutstockNominalThickness(sngOverallThickness, strSpecies)
            AddNewAssembyInstruction(oCutstockAssembly, "Overall Cutstock Nominal Thickness", strOverallThickness)
        End If

        ' The interior species comes from the part's "Interior Species", else the assembly's
        ' "Species", else stays "Pine".
        Dim strSpeciesInside As String = "Pine"
        Dim strSpeciesOutside As String = "Pine"
        If oFinishedPart.Instructions.Item("Interior Species") IsNot Nothing Then
            strSpeciesInside = oFinishedPart.Instructions.Item("Interior Species").Value
        ElseIf oFinishedPartAssembly.Instructions.Item("Species") IsNot Nothing Then
            strSpeciesInside = oFinishedPartAssembly.Instructions.Item("Species").Value
        End If

        ' The part's "Exterior Species" is consulted only when the assembly also has one. Without
        ' an assembly exterior species, the part's plain "Species" is used, else "Pine".
        If oFinishedPartAssembly.Instructions.Item("Exterior Species") IsNot Nothing Then
            strSpeciesOutside = oFinishedPartAssembly.Instructions.Item("Exterior Species").Value
            If oFinishedPart.Instructions.Item("Exterior Species") IsNot Nothing Then
                strSpeciesOutside = oFinishedPart.Instructions.Item("Exterior Species").Value
            End If
            Dim strProcess As String = GetInstructionValues(oFinishedPart.Instructions.Item("Manufacturing Process"))
            ' For the impact process, Hard Maple is forced on the local value and the assembly.
            ' When the part has an exterior species, it is forced there too, and the description
            ' and species text are rewritten.
            If strProcess = "T - Mixed Species Glued Maple Exterior (Impact)" Then
                strSpeciesOutside = "Hard Maple"
                oFinishedPartAssembly.Instructions.Item("Exterior Species").Value = "Hard Maple"
                If oFinishedPart.Instructions.Item("Exterior Species") IsNot Nothing Then
                    oFinishedPart.Instructions.Item("Exterior Species").Value = "Hard Maple"
                    If oFinishedPart.Instructions.Item("Species") IsNot Nothing Then
                        ' The description is edited using the species value before that value is
                        ' itself rewritten. For example, description "Stile Fir/Pine" with species
                        ' "Fir/Pine" becomes "Stile Fir/Pine/Hard Maple".
                        If oFinishedPart.Description.Contains(oFinishedPart.Instructions.Item("Species").Value) Then
                            oFinishedPart.Description = oFinishedPart.Description.Replace(oFinishedPart.Instructions.Item("Species").Value, oFinishedPart.Instructions.Item("Species").Value + "/Hard Maple")
                        ElseIf Not oFinishedPart.Description.Contains("/Hard Maple") Then
                            oFinishedPart.Description += "/Hard Maple"
                        End If

                        ' Continuing the example, species "Fir/Pine" ends with "/Pine" and becomes
                        ' "Fir/Hard Maple". A species already containing "/Hard Maple" is left
                        ' alone.
                        If oFinishedPart.Instructions.Item("Species").Value.EndsWith("/Pine") Then
                            oFinishedPart.Instructions.Item("Species").Value = oFinishedPart.Instructions.Item("Species").Value.Replace("/Pine", "/Hard Maple")
                        ElseIf Not oFinishedPart.Instructions.Item("Species").Value.Contains("/Hard Maple") Then
                            oFinishedPart.Instructions.Item("Species").Value += "/Hard Maple"
                        End If

                        If oFinishedPartAssembly.Instructions.Item("Species") IsNot Nothing Then
                            oFinishedPartAssembly.Instructions.Item("Species").Value = oFinishedPart.Instructions.Item("Species").Value
                        End If
                    End If
                End If
            End If
        ElseIf oFinishedPart.Instructions.Item("Species") IsNot Nothing Then
            strSpeciesOutside = oFinishedPart.Instructions.Item("Species").Value
        End If

        ' The combined species is built only if no "Finished Cutstock Species" exists yet on the
        ' cutstock assembly.
        If oCutstockAssembly.Instructions.Item("Finished Cutstock Species") Is Nothing Then
            Dim strSpecies As String = ""
            Dim strSpeciesOrientation As String = ""
            If oFinishedPart.Instructions.Item("Species Orientation (Finished Part)") IsNot Nothing Then
                strSpeciesOrientation = oFinishedPart.Instructions.Item("Species Orientation (Finished Part)").Value
            End If
            ' "Species Orientation" on the part takes precedence over "Species Orientation
            ' (Finished Part)" because it is read second.
            If oFinishedPart.Instructions.Item("Species Orientation") IsNot Nothing Then
                strSpeciesOrientation = oFinishedPart.Instructions.Item("Species Orientation").Value
            End If
            ' The interior species is skipped when empty, "-", or when the orientation is
            ' "Exterior". The exterior species is skipped when empty, "-", or already a substring.
            ' Inside "Pine" with outside "Hard Maple" gives "Pine/Hard Maple", and inside and
            ' outside both "Pine" gives "Pine".
            If strSpeciesInside.Length > 0 And strSpeciesInside <> "-" Then
                If strSpeciesOrientation <> "Exterior" Then
                    strSpecies = strSpeciesInside
                End If
            End If
            If strSpeciesOutside.Length > 0 And strSpeciesOutside <> "-" And Not strSpecies.Contains(strSpeciesOutside) Then
                If strSpecies.Length > 0 Then
                    strSpecies &= "/" & strSpeciesOutside
                Else
                    strSpecies = strSpeciesOutside
                End If
            End If

            Dim strProcess As String = GetInstructionValues(oFinishedPart.Instructions.Item("Manufacturing Process"))
            ' Any process starting with "VGF - " replaces the whole combined species.
            If strProcess.StartsWith("VGF - ") Then
                strSpecies = "Flat Grain Fir"
            End If

            AddNewAssembyInstruction(oCutstockAssembly, "Finished Cutstock Species", strSpecies)
        End If

        ' The part's quantity is used when present, otherwise 1. Either way, nothing is added if
        ' the instruction already exists.
        If oFinishedPart.Instructions.Item("Quantity") IsNot Nothing And oCutstockAssembly.Instructions.Item("Finished Cutstock Quantity") Is Nothing Then
            AddNewAssembyInstruction(oCutstockAssembly, "Finished Cutstock Quantity", oFinishedPart.Instructions.Item("Quantity").Value)
        ElseIf oFinishedPart.Instructions.Item("Quantity") Is Nothing And oCutstockAssembly.Instructions.Item("Finished Cutstock Quantity") Is Nothing Then
            AddNewAssembyInstruction(oCutstockAssembly, "Finished Cutstock Quantity", 1)
        End If

        Dim alRouting As ArrayList = oCutstockAssembly.Routing
        ' The cutting route code is added only for parts without a "Radius Door Sash" instruction.
        If oFinishedPart.Instructions.Item("Radius Door Sash") Is Nothing Then
            BOM_AddRouteCodes(alRouting, "Cutting", 74, 0, 0)
        End If

        ' The label uses the part's "Profile" instruction, not strProfile, so a blank profile
        ' chosen above does not appear here.
        If strProfile <> "6834" Then
            AddNewAssembyInstruction(oCutstockAssembly, "1095W - Cutting Label", GetInstructionValues(oFinishedPart.Instructions.Item("Profile")))
        End If

        'add cutstock parts
        AddCutstockPartsToAssembly(Common, oCutstockAssembly, oFinishedPartAssembly, oFinishedPart)

        ' The cut list text joins thickness, species and class with spaces. For example, "5/4",
        ' "Pine" and "Clear" give "5/4 Pine Clear".
        For Each oPart As MultilevelBomPart In oCutstockAssembly.Parts
            If oPart.ID = "MakeToOrderCutstockPart" Then
                AddNewPartInstruction(oPart, "1094W - Cutting Parts List", GetInstructionValues(oPart.Instructions.Item("Cutstock Nominal Thickness")) + " " + GetInstructionValues(oPart.Instructions.Item("Cutstock Species")) + " " + GetInstructionValues(oPart.Instructions.Item("Cutstock Class")))
            End If
        Next

        ' The fingerjoint flag can be set only when the part has no cutstock template and the
        ' assembly holds exactly one cutstock part whose class is "Fingerjoint" or "Edgeglued
        ' Fingerjoint".
        Dim bEdgeGluedFingerjointParts As Boolean = False
        If oFinishedPart.Instructions.Item("Cutstock Template") Is Nothing Then
            If oCutstockAssembly.Parts.Count = 1 Then
                For Each oCutstockPart As MultilevelBomPart In oCutstockAssembly.Parts
                    If GetInstructionValues(oCutstockPart.Instructions.Item("Cutstock Class")) = "Fingerjoint" Or GetInstructionValues(oCutstockPart.Instructions.Item("Cutstock Class")) = "Edgeglued Fingerjoint" Then
                        bEdgeGluedFingerjointParts = True
                    End If
                Next
            End If
        End If

        ' Without a template, the class is "Solid" unless one already exists or the flag is set.
        ' The fingerjoint case adds "Fingerjoint" without checking for an existing class.
        If oFinishedPart.Instructions.Item("Cutstock Template") Is Nothing And oCutstockAssembly.Instructions.Item("Finished Cutstock Class") Is Nothing And Not bEdgeGluedFingerjointParts Then AddNewAssembyInstruction(oCutstockAssembly, "Finished Cutstock Class", "Solid")
        If bEdgeGluedFingerjointParts Then AddNewAssembyInstruction(oCutstockAssembly, "Finished Cutstock Class", "Fingerjoint")
        ' With a template, the class is "Solid" for exactly one part and "Solid Glue-Up"
        ' otherwise, including zero parts. Any part class containing "LVL" switches it to "LVL
        ' Glue-Up".
        If oFinishedPart.Instructions.Item("Cutstock Template") IsNot Nothing And oCutstockAssembly.Instructions.Item("Finished Cutstock Class") Is Nothing Then
            Dim strClass = "Solid Glue-Up"
            If oCutstockAssembly.Parts.Count = 1 Then strClass = "Solid"
            For Each oCutstockPart As MultilevelBomPart In oCutstockAssembly.Parts
                If GetInstructionValues(oCutstockPart.Instructions.Item("Cutstock Class")).Contains("LVL") Then
                    strClass = "LVL Glue-Up"
                    Exit For
                End If
            Next
            AddNewAssembyInstruction(oCutstockAssembly, "Finished Cutstock Class", strClass)
        End If

        'put Fingerjoints instruction on Finished Part Assembly (oFinishedPartAssembly)
        If bEdgeGluedFingerjointParts Then
            ' "Yes" is written only when the fingerjoint flag was set above.
            AddNewAssembyInstruction(oFinishedPartAssembly, "Fingerjoints", "Yes")
        Else
            AddNewAssembyInstruction(oFinishedPartAssembly, "Fingerjoints", "No")
        End If

        ' On dev or test servers, a sub-assembly is created per cutstock part and lumber is chosen
        ' for each child assembly the cutstock assembly enumerates. Elsewhere, lumber is chosen
        ' once for the whole cutstock assembly.
        If CC_IsUserOnDevServer(Common.Windows(0)) Or CC_IsUserOnTestServer(Common.Windows(0)) Then
            AddCutstockPartSubAssemblies(Common, oCutstockAssembly, oFinishedPart)

            For Each oCutstockSubAssembly As MultilevelBom In oCutstockAssembly
                GetBestLumberPartForCutstockPart(Common, oCutstockSubAssembly, oFinishedPart)
            Next
        Else
            GetBestLumberPartForCutstockPart(Common, oCutstockAssembly, oFinishedPart)
        End If

        ' The template instruction lookup runs after the parts and lumber exist and before the
        ' species instructions are written.
        LookupSharepointValue_CutstockTemplateInstructions(Common, oCutstockAssembly)

        'Species Orientations
        Dim bBothExteriorAndExteriorSpecies As Boolean = False
        Dim bBothInteriorAndInteriorSpecies As Boolean = False
        ' An explicit part orientation wins, and "Both Interior/Exterior" sets only the exterior
        ' flag. A part without an orientation counts as interior unless the interior species is
        ' "-", then as exterior unless the exterior species is "-".
        For Each oCutstockPart As MultilevelBomPart In oCutstockAssembly.Parts
            If oCutstockPart.Instructions.Item("Species Orientation") IsNot Nothing Then
                Select Case oCutstockPart.Instructions.Item("Species Orientation").Value
                    Case "Interior" : bBothInteriorAndInteriorSpecies = True
                    Case "Exterior" : bBothExteriorAndExteriorSpecies = True
                    Case "Both Interior/Exterior" : bBothExteriorAndExteriorSpecies = True
                End Select
            ElseIf strSpeciesInside <> "-" Then
                bBothInteriorAndInteriorSpecies = True
            ElseIf strSpeciesOutside <> "-" Then
                bBothExteriorAndExteriorSpecies = True
            End If
        Next
        ' One "Interior" part plus one "Exterior" part writes both species. With no parts, both
        ' flags stay false and both instructions get "-".
        If bBothInteriorAndInteriorSpecies And bBothExteriorAndExteriorSpecies Then
            AddNewAssembyInstruction(oCutstockAssembly, "Interior Species", strSpeciesInside)
            AddNewAssembyInstruction(oCutstockAssembly, "Exterior Species", strSpeciesOutside)
        ElseIf bBothInteriorAndInteriorSpecies Then
            AddNewAssembyInstruction(oCutstockAssembly, "Interior Species", strSpeciesInside)
            AddNewAssembyInstruction(oCutstockAssembly, "Exterior Species", "-")
        ElseIf bBothExteriorAndExteriorSpecies Then
            AddNewAssembyInstruction(oCutstockAssembly, "Interior Species", "-")
            AddNewAssembyInstruction(oCutstockAssembly, "Exterior Species", strSpeciesOutside)
        Else
            AddNewAssembyInstruction(oCutstockAssembly, "Interior Species", "-")
            AddNewAssembyInstruction(oCutstockAssembly, "Exterior Species", "-")
        End If

        Dim strManufacturingProcess As String = GetInstructionValues(oFinishedPart.Instructions.Item("Manufacturing Process"))
        ' For "VGF - " processes, each species that is not "-" is replaced with Flat Grain Fir, so
        ' the dash placeholders written above survive.
        If strManufacturingProcess.StartsWith("VGF - ") Then
            If oCutstockAssembly.Instructions.Item("Interior Species") IsNot Nothing AndAlso oCutstockAssembly.Instructions.Item("Exterior Species") IsNot Nothing Then
                If oCutstockAssembly.Instructions.Item("Interior Species").Value <> "-" Then oCutstockAssembly.Instructions.Item("Interior Species").Value = "Flat Grain Fir"
                If oCutstockAssembly.Instructions.Item("Exterior Species").Value <> "-" Then oCutstockAssembly.Instructions.Item("Exterior Species").Value = "Flat Grain Fir"
            End If
        End If
        ' The cutstock assembly is attached only after every instruction, part and lumber choice
        ' has been applied.
        oFinishedPartAssembly.Add(oCutstockAssembly)
    End Sub
#End Region

End Class
