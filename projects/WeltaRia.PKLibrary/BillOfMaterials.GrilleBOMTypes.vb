' These helpers walk a multilevel bill-of-materials tree and tag its nodes with instructions and
' routing codes, choosing nodes by matching names such as "Unit", "Frame", "Sash" and "Sill". Each
' method takes a MultilevelBom node and writes through the inherited instruction and routing
' helpers into that node's children. AddPaintShopReleaseViewOnSubAssemblies recurses through the
' whole tree, while the other methods walk a fixed number of levels. The methods keep no fields of
' their own, so every change lives in the tree passed in.
Imports WeltaRia.Interface
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Each member has an explicit value, so reordering the members does not change the integer any
    ''' of them maps to.
    ''' </summary>
    Enum GrilleBOMTypes
        RunGrilleBOMs = 0
        RunGrilleDimensionDrawing = 1
        RunGrilleLimitations = 2
        RunGrilleQAFiltering = 3
        GetLiteCountInformation = 4
    End Enum

    ''' <summary>
    ''' Only RunLooseAssembly starts True and every ShipFrom flag starts False, so a new instance
    ''' asks for loose assembly and no shipping department until a caller sets one.
    ''' </summary>
    Private Class MilenixLoosePartsRoutingsInfo
        Public RunLooseAssembly As Boolean = True
        Public ShipFromRadiusDirectSetDepartment As Boolean = False
        Public ShipFromRadiusDoorsDepartment As Boolean = False
        Public ShipFromDoorShopDepartment As Boolean = False
        Public ShipFromDoorSillsDepartment As Boolean = False
        Public ShipFromDoubleHungDepartment As Boolean = False
        Public ShipFromCasementDepartment As Boolean = False
        Public ShipFromBundling As Boolean = False
        Public ShipFromPackaging As Boolean = False
    End Class

    ''' <summary>
    ''' Spreads Hinging and Unit Location ID instructions down Frame and Sash subtrees, and does
    ''' nothing unless the given assembly's name contains "Unit".
    ''' </summary>
    Private Sub AddHinging_UnitLocationIDOnSubAssemblies(ByVal Common As WeltaRia.VSACommon, ByVal oAssembly As TormeVex.MultilevelBom, Optional ByVal strValue As String = "")
        Dim oBOMSubAssembly As TormeVex.MultilevelBom
        Dim oBOMSubAssemblyInner As TormeVex.MultilevelBom
        Dim oBomInnerSubassembly1 As TormeVex.MultilevelBom
        Dim oBomInnerSubassemblyInner1 As TormeVex.MultilevelBom
        Dim oBOMPart As TormeVex.MultilevelBom

        If oAssembly.Name.Contains("Unit") Then
            For Each oBOMSubAssembly In oAssembly
                ' Each Frame or Sash child pushes its own Hinging instruction to all of its
                ' subassemblies. A child without a Hinging instruction is left alone.
                If oBOMSubAssembly.Name.Contains("Frame") Or oBOMSubAssembly.Name.Contains("Sash") Then
                    If oBOMSubAssembly.Instructions("Hinging") IsNot Nothing Then
                        AddAssembyInstructionToAllSubassemblies(oBOMSubAssembly, oBOMSubAssembly.Instructions("Hinging"))
                    End If
                End If

                If oBOMSubAssembly.Name.Contains("Frame") Or oBOMSubAssembly.Name.Contains("Sash") Then

                    ' The unit's own Unit Location ID is pushed into every Frame or Sash subtree
                    ' first, before any deeper node pushes its own value.
                    If oAssembly.Instructions("Unit Location ID") IsNot Nothing Then
                        AddAssembyInstructionToAllSubassemblies(oBOMSubAssembly, oAssembly.Instructions("Unit Location ID"))
                    End If

                    ' Each direct child of a Frame or Sash then pushes its own Unit Location ID
                    ' into its subtree. Because this runs after the unit-level push, the child's
                    ' value is applied later to that subtree.
                    For Each oBOMSubAssemblyInner In oBOMSubAssembly
                        If oBOMSubAssemblyInner.Instructions("Unit Location ID") IsNot Nothing Then
                            AddAssembyInstructionToAllSubassemblies(oBOMSubAssemblyInner, oBOMSubAssemblyInner.Instructions("Unit Location ID"))
                        End If

                        ' A nested unit is handled by exact names only: children named exactly
                        ' "Sash" push their ID, and inside them only children named exactly "Sash
                        ' Cut Parts" push theirs.
                        If oBOMSubAssemblyInner.Name.Contains("Unit") Then
                            For Each oBomInnerSubassembly1 In oBOMSubAssemblyInner
                                If oBomInnerSubassembly1.Name = "Sash" Then
                                    If oBomInnerSubassembly1.Instructions("Unit Location ID") IsNot Nothing Then
                                        AddAssembyInstructionToAllSubassemblies(oBomInnerSubassembly1, oBomInnerSubassembly1.Instructions("Unit Location ID"))
                                    End If

                                    For Each oBomInnerSubassemblyInner1 In oBomInnerSubassembly1
                                        If oBomInnerSubassemblyInner1.Name = "Sash Cut Parts" Then
                                            If oBomInnerSubassemblyInner1.Instructions("Unit Location ID") IsNot Nothing Then
                                                AddAssembyInstructionToAllSubassemblies(oBomInnerSubassemblyInner1, oBomInnerSubassemblyInner1.Instructions("Unit Location ID"))
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                        ElseIf oBOMSubAssemblyInner.Name = "Frame Cut Parts" Then
                            ' Under "Frame Cut Parts", each part pushes its own Unit Location ID,
                            ' one level deeper than the Frame's other children.
                            For Each oBOMPart In oBOMSubAssemblyInner

                                If oBOMPart.Instructions("Unit Location ID") IsNot Nothing Then
                                    AddAssembyInstructionToAllSubassemblies(oBOMPart, oBOMPart.Instructions("Unit Location ID"))
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' Adds paint-release instructions to any assembly that holds painted wood parts, then recurses
    ''' into every child so the whole tree below is visited depth first.
    ''' </summary>
    Private Sub AddPaintShopReleaseViewOnSubAssemblies(ByVal Common As WeltaRia.VSACommon, ByVal oAssembly As TormeVex.MultilevelBom, Optional ByVal strValue As String = "")

        'This method should only be called for forgent orders.
        'The forgent will have the LHS/RHS product info at the same place the final design info would be.
        'There is not an easy way to figure that out and that is the product named directly above it.
        'So, if this one acciddently gets modified in the code for other products, it is very easy to get a workaround
        'in here to pull the name.  This method will be overall unreliable given the LHS/RHS product naming info is not
        'a finished design name.  It should tell the paint room if a thing is LHS/RHS. thus a workaround method could
        'convey that.
        If Common.Windows(0).SeriesName <> "Forgent Series" Then
            ' Only the series name of the first window decides this. Any other series leaves the
            ' tree untouched.
            Exit Sub
        End If

        Dim oBOMPart As CommonLibrary.MultilevelBomPart
        Dim oBOMSubAssembly As TormeVex.MultilevelBom
        If oAssembly.Parts.Count > 0 Then

            For Each oBOMPart In oAssembly.Parts
                ' A part needs both a Part Class and a Color instruction before it is considered.
                ' Parts lacking either are skipped.
                If oBOMPart.Instructions("Part Class") IsNot Nothing And oBOMPart.Instructions("Color") IsNot Nothing Then
                    ' An Unfinished or Primed Latex color on any part ends the whole call for this
                    ' assembly. That includes the recursion below, so its entire subtree gets no
                    ' paint instructions.
                    If oBOMPart.Instructions("Color").Value.Contains("Unfinished") Or oBOMPart.Instructions("Color").Value.Contains("Primed Latex") Then
                        Exit Sub
                    End If
                    ' Only wood parts count, and a part whose description mentions Skid or Locator
                    ' Jig is ignored even if it is wood.
                    If oBOMPart.Instructions("Part Class").Value = "Wood Part" And Not oBOMPart.Description.Contains("Skid") And Not oBOMPart.Description.Contains("Locator Jig") Then
                        ' The view is added to the assembly only when absent, so several wood
                        ' parts in one assembly produce a single instruction.
                        If oAssembly.Instructions("Paint Releasing View") Is Nothing Then
                            AddNewAssembyInstruction(oAssembly, "Paint Releasing View", "2188M - Manawa Paint Release")
                        End If
                        ' Interior Paint and Double Coat Clear colors still receive the release
                        ' view but get no lead time and no interior color.
                        If Not oBOMPart.Instructions("Color").Value.Contains("Interior Paint") And (Not oBOMPart.Instructions("Color").Value.Contains("Double Coat Clear")) Then
                            If oBOMPart.Instructions("Leadtime Bradedor Paint Shop") Is Nothing Then
                                ' A lead time of 8 is written onto the assembly, not onto the
                                ' part.
                                AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 8)
                            End If

                            If oBOMPart.Instructions("Interior Paint Color") Is Nothing Then
                                ' The part's Color value is copied verbatim as the assembly's
                                ' Interior Paint Color.
                                AddNewAssembyInstruction(oAssembly, "Interior Paint Color", oBOMPart.Instructions("Color").Value)
                            End If
                        End If
                    End If
                End If
            Next

        End If

        ' Children are visited even when this assembly has no parts, and each receives an empty
        ' strValue.
        If oAssembly.Count > 0 Then
            For Each oBOMSubAssembly In oAssembly
                AddPaintShopReleaseViewOnSubAssemblies(Common, oBOMSubAssembly, "")
            Next
        End If
    End Sub

    ''' <summary>
    ''' Labels each child of the assembly, and two levels beneath it, with the name of the nearest
    ''' preceding Frame or Sash child.
    ''' </summary>
    Private Sub AddParentLabelsBradedorCasements(ByVal Common As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom, Optional ByVal strValue As String = "")

        Dim strProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)

        Dim oBOMSubAssembly As TormeVex.MultilevelBom
        Dim oBOMSubAssemblyInner As TormeVex.MultilevelBom
        Dim oBOMSubAssemblyInner2 As TormeVex.MultilevelBom
        ' strValue is never reset inside the loop, so a child that is neither Frame nor Sash
        ' inherits the last label. For example, children "Frame", "Hardware" and "Sash 1" are
        ' labelled "Frame", "Frame" and "Sash 1". A non-empty strValue from the caller labels
        ' children before the first Frame or Sash.
        For Each oBOMSubAssembly In oAssembly
            If oBOMSubAssembly.Name.Contains("Frame") Then
                strValue = oBOMSubAssembly.Name
            ElseIf oBOMSubAssembly.Name.Contains("Sash") Then
                strValue = oBOMSubAssembly.Name
            End If

            If strValue <> "" Then
                ' The direct child is labelled unconditionally, while its children and
                ' grandchildren are labelled only if they have no Parent Label yet, which keeps
                ' any label set earlier.
                AddNewAssembyInstruction(oBOMSubAssembly, "Parent Label", strValue)
                For Each oBOMSubAssemblyInner In oBOMSubAssembly
                    If oBOMSubAssemblyInner.Instructions("Parent Label") Is Nothing Then
                        AddNewAssembyInstruction(oBOMSubAssemblyInner, "Parent Label", strValue)
                    End If

                    For Each oBOMSubAssemblyInner2 In oBOMSubAssemblyInner
                        If oBOMSubAssemblyInner2.Instructions("Parent Label") Is Nothing Then
                            AddNewAssembyInstruction(oBOMSubAssemblyInner2, "Parent Label", strValue)
                        End If
                    Next
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reroutes the children of a variation-6 assembly between the Double Hung and the Radius and
    ''' Direct Set routings, deciding by name in three branches.
    ''' </summary>
    Private Sub AddRouteCoutes_ReleaseViewOnSubassemblies_Variation6(ByVal Common As WeltaRia.VSACommon, ByVal oAssembly As TormeVex.MultilevelBom)
        Dim oBOMSubAssembly As TormeVex.MultilevelBom

        For Each oBOMSubAssembly In oAssembly

            ' Frame members lose the Double Hung route. Because "Sill Nosing" contains "Sill", a
            ' Sill Nosing without "Waterseal" or "Exterior Nosing" in its name is handled here
            ' rather than by the next branch.
            If (oBOMSubAssembly.Name.Contains("Head Jamb") Or (oBOMSubAssembly.Name.Contains("Sill") And Not oBOMSubAssembly.Name.Contains("Waterseal")) Or oBOMSubAssembly.Name.Contains("Side Jamb") Or oBOMSubAssembly.Name.Contains("Blind Stop")) And Not oBOMSubAssembly.Name.Contains("Exterior Nosing") Then

                If CSSharedFunctions.BOM_CheckRouteCodeExist(oBOMSubAssembly, "Bradedor Double Hung Assembly") Then
                    DeleteRoutingFromAssembly(oBOMSubAssembly, "Bradedor Double Hung Assembly")
                End If
                If oBOMSubAssembly.Instructions("Releasing View") IsNot Nothing Then
                    ' Only the exact 2077W value is swapped, and any other Releasing View is kept
                    ' as it is.
                    If GetInstructionValues(oBOMSubAssembly.Instructions("Releasing View")) = "2077W - Bradedor Double Hung" Then

                        ' The old instruction is removed before the new one is added, so the
                        ' subassembly ends up with the 2066W view in place of 2077W.
                        DeleteInstructionFromAssembly(oBOMSubAssembly, oBOMSubAssembly.Instructions("Releasing View"))
                        AddNewAssembyInstruction(oBOMSubAssembly, "Releasing View", "2066W - Radius and Direct Set")

                    End If
                End If


            ElseIf oBOMSubAssembly.Name.Contains("Sill Nosing") Or oBOMSubAssembly.Name.Contains("Exterior Casing") Then
                ' Exterior Casing and the remaining Sill Nosing names only drop the Radius and
                ' Direct Set Assembly route and gain nothing in return.
                If CSSharedFunctions.BOM_CheckRouteCodeExist(oBOMSubAssembly, "Bradedor Radius and Direct Set Assembly") Then
                    DeleteRoutingFromAssembly(oBOMSubAssembly, "Bradedor Radius and Direct Set Assembly")
                End If
            Else
                ' Every other child trades the Radius and Direct Set Sub Assembly route for the
                ' Double Hung Assembly route.
                If CSSharedFunctions.BOM_CheckRouteCodeExist(oBOMSubAssembly, "Bradedor Radius and Direct Set Sub Assembly") Then
                    DeleteRoutingFromAssembly(oBOMSubAssembly, "Bradedor Radius and Direct Set Sub Assembly")
                End If
                ' The existence check keeps a second Double Hung Assembly route from being added
                ' when the method runs more than once on the same tree.
                If Not CSSharedFunctions.BOM_CheckRouteCodeExist(oBOMSubAssembly, "Bradedor Double Hung Assembly") Then
                    CSSharedFunctions.BOM_AddRouteCodes(oBOMSubAssembly.Routing, "Bradedor Double Hung Assembly", 116, 0, 0)
                End If
            End If

        Next
    End Sub


End Class
