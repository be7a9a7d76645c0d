' Copies a multilevel BOM assembly into a target list while tagging each source node with a shared
' instruction, and collects a slab's sub-units of a requested type. Both methods walk a fixed
' depth with nested loops, not recursion. The copy rebuilds the tree top-down, attaching each
' copied child to its copied parent, so each call adds one rebuilt tree to the list.
Imports WeltaRia
Imports WeltaRia.UserLibrary
Imports TormeVex

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials


    Private Sub AddAssemblyAndSubAssembliesToAssemblyList(ByVal oParentAssembly As MultilevelBom, ByVal oAssembly As MultilevelBom, ByVal oAssemblyListToAddToUnitAssembly As MultilevelBomList)

        ' One instruction instance is created here and the same object is added to every visited
        ' source node.
        Dim oRemoveInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")

        Dim oNewAssembly As New MultilevelBom
        ' The value returned by CopyBOMAssemblies is used as the copy and receives the children.
        Dim oCopyOfExistingMultilevelBom As MultilevelBom = CopyBOMAssemblies(oNewAssembly, oAssembly, True, True)
        ' The copy goes into the list before its children are attached, so children added later
        ' still appear in the listed tree.
        oAssemblyListToAddToUnitAssembly.Add(oCopyOfExistingMultilevelBom)
        oAssembly.Instructions.Add(oRemoveInstruction)

        ' Only three levels below oAssembly are visited; deeper nodes are neither copied nor
        ' tagged.
        For Each oSubAssembly As MultilevelBom In oAssembly
            Dim oNewSubAssembly As New MultilevelBom
            Dim oCopyOfExistingSubAssembly As MultilevelBom = CopyBOMAssemblies(oNewSubAssembly, oSubAssembly, True, True)
            oCopyOfExistingMultilevelBom.Add(oCopyOfExistingSubAssembly)
            oSubAssembly.Instructions.Add(oRemoveInstruction)

            For Each oSubSubAssembly As MultilevelBom In oSubAssembly
                Dim oNewSubSubAssembly As New MultilevelBom
                Dim oCopyOfExistingSubSubAssembly As MultilevelBom = CopyBOMAssemblies(oNewSubSubAssembly, oSubSubAssembly, True, True)
                oCopyOfExistingSubAssembly.Add(oCopyOfExistingSubSubAssembly)
                oSubSubAssembly.Instructions.Add(oRemoveInstruction)

                For Each oSubSubSubAssembly As MultilevelBom In oSubSubAssembly
                    Dim oNewSubSubSubAssembly As New MultilevelBom
                    Dim oCopyOfExistingSubSubSubAssembly As MultilevelBom = CopyBOMAssemblies(oNewSubSubSubAssembly, oSubSubSubAssembly, True, True)
                    oCopyOfExistingSubSubAssembly.Add(oCopyOfExistingSubSubSubAssembly)
                    oSubSubSubAssembly.Instructions.Add(oRemoveInstruction)
                Next

            Next


        Next

    End Sub

    ''' <summary>
    ''' A matching unit is added and not descended into, so its own matching descendants are
    ''' skipped. For example, slab→A (other type)→B (match)→C (match) yields only B. The slab itself
    ''' is never tested.
    ''' </summary>
    Private Function GetAllSubUnitsInSlabByType(ByVal oParentSlab As AWindow, ByVal SubUnitType As SubUnitTypes) As WindowList

        Dim oReturnWindowList As New WindowList

        For Each SubUnit As AWindow In oParentSlab.SubUnits
            If SubUnit.SubUnitType = SubUnitType Then
                oReturnWindowList.Add(SubUnit)
            Else
                For Each SubSubUnit As AWindow In SubUnit.SubUnits
                    If SubSubUnit.SubUnitType = SubUnitType Then
                        oReturnWindowList.Add(SubSubUnit)
                    Else
                        For Each SubSubSubUnit As AWindow In SubSubUnit.SubUnits
                            If SubSubSubUnit.SubUnitType = SubUnitType Then
                                oReturnWindowList.Add(SubSubSubUnit)
                            Else
                                For Each SubSubSubSubUnit As AWindow In SubSubSubUnit.SubUnits
                                    If SubSubSubSubUnit.SubUnitType = SubUnitType Then
                                        oReturnWindowList.Add(SubSubSubSubUnit)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' The list is empty when nothing matches within four levels.
        Return oReturnWindowList
    End Function

End Class
