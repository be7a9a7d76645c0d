' Copies, labels and flags instructions on a multilevel bill-of-materials tree. Instructions on a
' parent assembly are copied onto a finished-part sub-assembly, filtered by instruction name and
' by the kind of part. An "Error Message" instruction is written on a part only when the first
' window passes a chain of series and product checks. A "Parent Label" is pushed recursively from
' unit, sash, panel and mull-post assemblies down to the assemblies beneath them. The three
' routines share no state and rely only on the class's instruction helpers.
Imports System.Reflection
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.Utilities
Imports ZALDETIA.WindowClassLibrary
Imports Microsoft.VisualBasic.FileIO

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Part Methods"

    ''' <summary>
    ''' Copies each parent instruction that the part does not already have. Bar-type parts (grilles,
    ''' PDL bars, removable wood bars, K-Bar) take almost everything. All other parts take only
    ''' listed names, plus a pattern-based fallback.
    ''' </summary>
    Private Sub CopyAssemblyInstructionsToWoodAndExtrusionPartSubAssemblies(ByVal oFinishedPartAssembly As MultilevelBom, ByVal oParentAssembly As MultilevelBom)
        ' Names are matched by substring except "K-Bar", which must match exactly.
        If oFinishedPartAssembly.Name.Contains("Grille") Or oFinishedPartAssembly.Name.Contains("PDL Bar") Or oFinishedPartAssembly.Name.Contains("Wood Removable Bar") Or oFinishedPartAssembly.Name = "K-Bar" Then
            For Each oInstruction As MultilevelBomInstruction In oParentAssembly.Instructions
                ' The name lookup returns Nothing when the part lacks that instruction, so
                ' existing values on the part are never overwritten.
                If oFinishedPartAssembly.Instructions(oInstruction.Name) Is Nothing Then
                    ' Bar parts skip any name containing "PDL Bar Count" and the exact name "MPU
                    ' Units"; every other missing instruction is copied by name and value.
                    If Not oInstruction.Name.Contains("PDL Bar Count") And Not oInstruction.Name = "MPU Units" Then
                        AddNewAssembyInstruction(oFinishedPartAssembly, oInstruction.Name, oInstruction.Value)
                    ElseIf oInstruction.Name = "PDL Bar Count" Then
                        'Do nothing
                    End If
                End If
            Next
        Else
            For Each oInstruction As MultilevelBomInstruction In oParentAssembly.Instructions
                If oFinishedPartAssembly.Instructions(oInstruction.Name) Is Nothing Then
                    ' Some cases attach the parent's own instruction object through
                    ' Instructions.Add, while others pass only its name and value to
                    ' AddNewAssembyInstruction.
                    Select Case oInstruction.Name
                        Case "Stile Fingerjoints"
                            ' Stile fingerjoints go only to parts whose name contains "Stile", so
                            ' rails and other members do not receive them.
                            If oFinishedPartAssembly.Name.Contains("Stile") Then
                                oFinishedPartAssembly.Instructions.Add(oInstruction)
                            End If
                        Case "Interior Finish", "Interior Frame Finish", "Interior Color", "Exterior Color", "Custom Exterior Color", _
                             "Exterior Frame Color", "Exterior Frame Finish", "Panel Species", _
                             "Interior Species", "Exterior Species", "Frame Fingerjoints", _
                             "Frame Species", _
                             "Paint Shop", "Exterior Frame Color", "Custom Interior Color", _
                             "Exterior Casing/Accessories", _
                             "Custom Exterior Casing/Accessories", "Exterior Casing/Accessories Fingerjoints", _
                             "Exterior Casing/Accessories Species", "Exterior Casing/Accessories Color", "Wood Treatment", "Bar Tape Color", _
                             "FSC Unit", "Drawing#", "Drawing# (Applied to Each Selected Unit)", _
                             "Unit Drawing#", "Unit Drawing# (Applied to Each Selected Unit)", _
                             "Glass Drawing#", "Glass Drawing# (Applied to Each Selected Unit)"
                            ' A part named exactly "Glazing Bead" gets "-" for Exterior Species
                            ' instead of the parent's value. For example, a parent value of "Oak"
                            ' still becomes "-" on the bead, while the bead's other finish
                            ' instructions keep the parent values.
                            If oFinishedPartAssembly.Name = "Glazing Bead" And oInstruction.Name = "Exterior Species" Then
                                AddNewAssembyInstruction(oFinishedPartAssembly, "Exterior Species", "-")
                            Else
                                AddNewAssembyInstruction(oFinishedPartAssembly, oInstruction.Name, oInstruction.Value)
                            End If

                        Case "Panel Label", "Panel Hinging", "Astragal Location", "Individual Panel Width (Fractional Inches)", "Individual Panel Height (Fractional Inches)", _
                          "Panel Designation", "Panel Installation Order", "Panel Installation Order", _
                          "Panel Installation Sort", "PDL Description", "PDL Description 2", "Glass Location", "Bar Profile - Interior", "Bar Size", "Second Bar Size", _
                          "Grille OSM Width", "Grille OSM Width (Fractional Inches)", "Grille OSM Height", _
                          "Grille OSM Height (Fractional Inches)", "Grille Bar Pattern", "Sash Hinging"
                            ' The same instruction object as the parent's is added here rather
                            ' than a new name/value entry.
                            oFinishedPartAssembly.Instructions.Add(oInstruction)

                        Case "Door Sill", "Jamb Depth", "Sill Strike Locations", "Sill Strike Locations (Fractional Inches)", "Head Strike Locations", _
                            "Head Strike Locations (Fractional Inches)", "Left Jamb Pivot(1) Location", "Left Jamb Pivot(1) Location (Fractional Inches)", _
                            "Right Jamb Pivot(1) Location", "Right Jamb Pivot(1) Location (Fractional Inches)", "Left Jamb Pivot(2) Location", _
                            "Left Jamb Pivot(2) Location (Fractional Inches)", "Right Jamb Pivot(2) Location", "Right Jamb Pivot(2) Location (Fractional Inches)"
                            AddNewAssembyInstruction(oFinishedPartAssembly, oInstruction.Name, oInstruction.Value)

                        Case "Product Sequence", "Box Size", "Door Hardware", "Coastal Hardware", "Frame Assembly", "54"" Lock Height", "Lock Height", _
                            "Performance", "Hinging", "Panel OSM", "Panel Installation", "Panel Hardware", "Extended Horns Description", "Actual Glass Width", "Actual Glass Height", _
                            "Actual Glass Width (Fractional Inches)", "Actual Glass Height (Fractional Inches)"
                            AddNewAssembyInstruction(oFinishedPartAssembly, oInstruction.Name, oInstruction.Value)

                        Case "Cross Rail Location", "Cross Rail Location (Fractional Inches)", "Panel Style Description"
                            AddNewAssembyInstruction(oFinishedPartAssembly, oInstruction.Name, oInstruction.Value)

                        Case "Mull Orientation", "Mull Width", "Mull Connection Type", "Mull Type", "Mull Visual Indicator", _
                            "Releasing View", "Sill Prep Notes"
                            AddNewAssembyInstruction(oFinishedPartAssembly, oInstruction.Name, oInstruction.Value)

                        Case "Is Subunit Included", "Return Department"
                            AddNewAssembyInstruction(oFinishedPartAssembly, oInstruction.Name, oInstruction.Value)

                        Case Else
                            ' Unlisted names are copied only if they contain " - " and neither
                            ' start with one of the listed prefixes nor contain "Capacity". For
                            ' example, "Hinge - Finish" is copied, but "1100 - Hinge" and "Load -
                            ' Capacity" are not.
                            If (oInstruction.Name.Contains(" - ")) And Not oInstruction.Name.StartsWith("1100") And Not oInstruction.Name.StartsWith("1180") And Not oInstruction.Name.StartsWith("1002K") And Not oInstruction.Name.StartsWith("1358K") And Not oInstruction.Name.StartsWith("1004K") And Not oInstruction.Name.StartsWith("1006K") And Not oInstruction.Name.StartsWith("1007K") And Not oInstruction.Name.Contains("Capacity") Then
                                AddNewAssembyInstruction(oFinishedPartAssembly, oInstruction.Name, oInstruction.Value)
                            End If
                            ' This check is made independently of the pattern filter above. When
                            ' the parent's name contains "Cut Parts", every unlisted instruction
                            ' is copied regardless of its name.
                            If oParentAssembly.Name.Contains("Cut Parts") Then
                                AddNewAssembyInstruction(oFinishedPartAssembly, oInstruction.Name, oInstruction.Value)
                            End If
                    End Select
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Writes strMessage as an "Error Message" instruction on oPart only when every gate below
    ''' passes, judged from the first window in Common.Windows. That collection must therefore hold
    ''' at least one window.
    ''' </summary>
    Private Sub CreateConfigurationError(ByVal Common As VSACommon, ByVal strMessage As String, ByVal oPart As MultilevelBomPart)
        ' Continues only for folding doors or windows, multi-slide units, or the "VistaLuxe
        ' Collection" series; any other product leaves without a message.
        If Not CC_IsFoldingDoorOrWindow(DirectCast(Common.Windows(0), WeltaRia.Window)) And _
           Not CC_IsMultiSlide(DirectCast(Common.Windows(0), WeltaRia.Window)) And Common.Windows(0).SeriesName <> "VistaLuxe Collection" Then
            Exit Sub
        End If

        'Customer specific configuration
        If CC_IsComplementaryProducts(DirectCast(Common.Windows(0), WeltaRia.Window)) And Me.UserObject.UserName.ToString().Contains("jsample") Then Exit Sub

        ' Vivante series units never receive the message, even if they passed the first gate.
        If Common.Windows(0).SeriesName = "Vivante Windows and Doors" Then Exit Sub

        ' Only units whose "Unit Type" back-end answer is "Complete Unit" get an error recorded.
        If GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Unit Type") <> "Complete Unit" Then
            Exit Sub
        End If

        ' Single, double, triple and quad sliding units are excluded even when they passed the
        ' earlier gates.
        If CC_IsSingleSliding(DirectCast(Common.Windows(0), WeltaRia.Window)) Or _
        CC_IsDoubleSliding(DirectCast(Common.Windows(0), WeltaRia.Window)) Or _
        CC_IsTripleSliding(DirectCast(Common.Windows(0), WeltaRia.Window)) Or _
        CC_IsQuadSliding(DirectCast(Common.Windows(0), WeltaRia.Window)) Then
            Exit Sub
        End If

        ' A Nothing part skips the instruction but still reaches the connection close. Every
        ' earlier Exit Sub leaves before CloseMilenixSqlConnections is called.
        If Not oPart Is Nothing Then
            AddNewPartInstruction(oPart, "Error Message", strMessage)
        End If

        'This is additional code to prevent Milenix SQL servers from blocking other SQL queries after the Bill of Materials is completed.
        CloseMilenixSqlConnections()
    End Sub

    ''' <summary>
    ''' Works only for the Forgent and Teutonic series. It recurses down the tree, and strValue
    ''' carries the label from the caller into each child. A child whose name matches none of the
    ''' branches keeps the inherited label, while a matching child computes its own label and passes
    ''' that down instead.
    ''' </summary>
    Private Sub AddParentLabelsOnSubAssemblies(ByVal Common As VSACommon, ByVal oAssembly As MultilevelBom, Optional ByVal strValue As String = "")
        'This adds a Parent Label instruction to all components of a unit.  Meaning, the subassemblies and parts directly underneath the subassemblies.
        'These cut parts are in no particular order though.  For example, for a panel, the order seen is: Panel Cut Parts, Panel Sash Stile assemblies, Panel Hardware
        If Not (Common.Windows(0).SeriesName = "Forgent Series" _
            Or Common.Windows(0).SeriesName = "Teutonic Series") Then Exit Sub
        If oAssembly.Name = "Unit" Then
            strValue = GetInstructionValues(oAssembly.Instructions("Frame Number"))
        ElseIf oAssembly.Name.StartsWith("Unit") Then
            strValue = GetInstructionValues(oAssembly.Instructions("Subframe Number"))
        ElseIf oAssembly.Name.Contains("Sash") And Not oAssembly.Name = "Sash Cut Parts" And _
           Not oAssembly.Name = "Sash Hardware" And Not oAssembly.Name = "Fixed Sash Clip" And _
           Not oAssembly.Name = "Finishing Strip" Then
            Dim strUnitLocationID As String = GetInstructionValues(oAssembly.Instructions("Unit Location ID"))
            Dim strLabel As String = GetInstructionValues(oAssembly.Instructions("Panel Label"))
            If oAssembly.Name.Contains("Sash") Then
                ' "N/A" is treated as no location ID, so such sashes fall back to their assembly
                ' description.
                If strUnitLocationID = "N/A" Then strUnitLocationID = ""
                Dim strSashDescription As String = GetInstructionValues(oAssembly.Instructions("Assembly Description"))
                Dim strProduct As String = GetInstructionValues(oAssembly.Instructions("Product"))
                'Leave the Subunit name for the HDN, Single Sliding, Double Hung, Casement Windows and Doors
                'Change this name for Jambar products, Glazing Bars, MPUs (bifolding windows), etc.
                If strProduct.Contains("Double Hung") Or strProduct.Contains("Sliding Window") Then
                    If strUnitLocationID = "N/A" Or strUnitLocationID = "" Then
                        strValue = strSashDescription
                    Else
                        strValue = strSashDescription
                    End If
                ElseIf strUnitLocationID <> "" Then
                    ' Other sashes with a location ID are labelled from it, so an ID of "2" gives
                    ' "Sash 2".
                    strValue = "Sash " & strUnitLocationID
                Else
                    strValue = strSashDescription
                End If

            End If
        ElseIf oAssembly.Name.Contains("Panel") And Not oAssembly.Name = "Panel Cut Parts" And Not oAssembly.Name = "Panel Hardware" Then
            Dim strPanelLabel As String = GetInstructionValues(oAssembly.Instructions("Panel Label"))
            If oAssembly.Name.Contains("Panel") Then
                strValue = strPanelLabel
            End If
        ElseIf oAssembly.Name.Contains("Mull Post") Then
            ' The mull post's orientation indicator is prefixed with "Mull", so an indicator of
            ' "A" gives "Mull A".
            strValue = "Mull " & GetInstructionValues(oAssembly.Instructions("Mull Orientation Indicator"))
        End If
        ' An empty label stops here, so the assembly gets no label and its children are not
        ' visited.
        If strValue <> "" Then
            If Not oAssembly.Name.StartsWith("Unit") Then
                AddNewAssembyInstruction(oAssembly, "Parent Label", strValue)
            End If
            ' Enumerating the assembly yields its child assemblies.
            For Each oChildAssembly As MultilevelBom In oAssembly
                ' A child that already has a Parent Label is skipped together with its whole
                ' subtree, so the first label applied from above is kept.
                If oChildAssembly.Instructions("Parent Label") Is Nothing Then
                    AddParentLabelsOnSubAssemblies(Common, oChildAssembly, strValue)
                End If
            Next
        End If
    End Sub

#End Region

End Class
