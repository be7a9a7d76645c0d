Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia
Imports System.Collections.Generic


Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Private Methods"

    ''' <summary>
    ''' Applies referenceID to this node and every descendant, depth first. Only Nothing skips the
    ''' update, so an empty string is still written down the whole tree.
    ''' </summary>
    Private Sub SetMLBReferenceID(ByVal referenceID As String, ByVal MLB As MultilevelBom)
        'PAR1442
        'Added a new function to apply the referenceID to all the Bom.ReferenceIDs for the indented Bom tree.
        'Need to do this so that only modified parts are shown on the DirectShipBom. Otherwise, all parts show
        ' because the intent is to show parts in common for unmodified Variants.
        Dim oBom As MultilevelBom

        'Nothing to do if not referenceID or not MultilevelBom
        If referenceID Is Nothing Then Exit Sub
        If MLB Is Nothing Then Exit Sub

        'Set ReferenceID
        MLB.ReferenceID = referenceID

        'If subassemblies then have to change the ReferenceId of their components
        If MLB.Count > 0 Then
            For Each oBom In MLB
                SetMLBReferenceID(referenceID, oBom)
            Next oBom
        End If

    End Sub
    ''' <summary>
    ''' Both flags are only ever set to True, never reset, so the caller must start them at False.
    ''' On return, both True means the subtree mixes DirectShip and other parts.
    ''' </summary>
    Private Sub CheckIfAllPartsAreDirectShip(ByVal oMLB As MultilevelBom, ByRef bHasPartsDirectShip As Boolean, ByRef bHasPartsNotDirectShip As Boolean)
        'PAR1442
        'Added a new functional to check if all the parts associated with this Bom level or any sublevel,
        ' all have the DirectShip zone.
        Dim oBom As MultilevelBom
        Dim oPart As MultilevelBomPart

        'See if any parts are Direct ship
        For Each oPart In oMLB.Parts
            ' This is a case-sensitive substring test on the part ID, so "DirectShip" anywhere in
            ' the ID counts.
            If oPart.ID.Contains("DirectShip") Then
                bHasPartsDirectShip = True
            Else
                bHasPartsNotDirectShip = True
            End If

        Next oPart

        'Check subassembly
        For Each oBom In oMLB
            ' The same ByRef flags are passed down, so results from every sublevel accumulate into
            ' the caller's values.
            CheckIfAllPartsAreDirectShip(oBom, bHasPartsDirectShip, bHasPartsNotDirectShip)
        Next oBom

    End Sub
    ''' <summary>
    ''' Moves parts carrying the instruction out of oAssembly into a new copy, changing the original
    ''' tree. Returns Nothing when no part in this subtree matches. oParentMLBList is only used at
    ''' the top call, because recursive calls pass Nothing for it.
    ''' </summary>
    Private Function SplitTrimAssemblyByParts(ByVal oParentMLBList As MultilevelBomList, ByVal oParentAssembly As MultilevelBom, ByVal oAssembly As MultilevelBom, ByVal strPartInstName As String, ByVal strPartInstrValue As String) As MultilevelBom

        ' This stays Nothing until the first match, which is how callers tell that a subtree had
        ' no matching parts.
        Dim oSplitMLB As MultilevelBom = Nothing
        Dim oAsmSplitMLB As MultilevelBom
        Dim oPartSplitMLB As MultilevelBomPart
        ' Indexes run from the end because a child can remove itself from oAssembly during the
        ' recursive call. Walking backwards and inserting at 0 keeps the original relative order:
        ' children A, B, C give C, then B C, then A B C.
        Dim intAsmIdx As Integer
        Dim intPartIdx As Integer

        'Create the new Built Assembly
        For intAsmIdx = oAssembly.Count - 1 To 0 Step -1
            'Check the Sub Assemblies
            oAsmSplitMLB = SplitTrimAssemblyByParts(Nothing, oAssembly, oAssembly(intAsmIdx), strPartInstName, strPartInstrValue)
            'Add the Sub Assemblies (that contain parts w/the matching instruction) to the Built Assembly
            If Not oAsmSplitMLB Is Nothing Then
                'Check to see if the Built Assembly was already created
                If oSplitMLB Is Nothing Then
                    'Copy the assembly so the information will carry over
                    'Always copy the parts because these will become the common parts, removal of the DirectShip
                    ' parts will tell the VariantRelease
                    oSplitMLB = CopyBOMAssemblies(oSplitMLB, oAssembly, True, False)
                End If
                'Add the Sub Assembly
                'As each level is created, the built assembly will be inserted at the parent level instead of
                ' at the end of the list. Ordering will be backwards from the original indented BOM that the
                ' user created so that the built assembly will be in the same position as the previous
                ' builder functionality(this will work with the functionality in the filters which actually do
                ' the building and removing of the directship and nondirectship parts).
                oSplitMLB.Insert(0, oAsmSplitMLB)
            End If
        Next intAsmIdx

        'Remove the parts with the matching instruction value (or just instruction) from the assembly
        For intPartIdx = oAssembly.Parts.Count - 1 To 0 Step -1
            ' A part without the instruction is never moved, even when strPartInstrValue is empty.
            ' An empty value matches any value of the instruction.
            If Not oAssembly.Parts(intPartIdx).Instructions(strPartInstName) Is Nothing Then
                'Match the instruction if it is specified, otherwise include all parts with the instruction
                If strPartInstrValue = "" OrElse oAssembly.Parts(intPartIdx).Instructions(strPartInstName).Value = strPartInstrValue Then
                    'Check to see if the Bulit Assembly was already created
                    If oSplitMLB Is Nothing Then
                        'Copy the assembly so the information will carry over
                        'Always copy the parts because these will become the common parts, removal of the DirectShip
                        ' parts will tell the VariantRelease
                        oSplitMLB = CopyBOMAssemblies(oSplitMLB, oAssembly, True, False)
                    End If
                    'Add the Part
                    'As each level is created, the built assembly will be inserted at the parent level instead of
                    ' at the end of the list. Ordering will be backwards from the original indented BOM that the
                    ' user created so that the built assembly will be in the same position as the previous
                    ' builder functionality(this will work with the functionality in the filters which actually do
                    ' the building and removing of the directship and non directship parts).
                    oPartSplitMLB = New MultilevelBomPart
                    oPartSplitMLB = CopyBOMParts(oPartSplitMLB, oAssembly.Parts(intPartIdx))
                    oSplitMLB.Parts.Insert(0, oPartSplitMLB)
                    'Remove the part from the original Bom
                    oAssembly.Parts.RemoveAt(intPartIdx)
                End If
            End If
        Next intPartIdx

        'Check to see if empty node, do not include it in either Bom
        If oAssembly.Parts.Count = 0 AndAlso oAssembly.Count = 0 Then
            'Remove the Assembly from parent list (This is the Original Bom)
            If Not oParentAssembly Is Nothing Then
                'Check the subassembly
                If oParentAssembly.Contains(oAssembly) Then
                    ' This removal shrinks the parent while the parent is in its own backward
                    ' loop. Only indexes above the current one shift, so the loop is unaffected.
                    oParentAssembly.Remove(oAssembly)
                End If
            ElseIf Not oParentMLBList Is Nothing Then
                'Check the root assembly
                If oParentMLBList.Contains(oAssembly) Then
                    ' Reached only at the top call, where oParentAssembly is set and this list is
                    ' the root of the original Bom.
                    oParentMLBList.Remove(oAssembly)
                End If
            End If
        End If

        'Return the new Built Part/Assembly
        Return oSplitMLB

    End Function
    ''' <summary>
    ''' Every Bom in Common, and in each of Common's windows, goes through the same server-dependent
    ''' routine.
    ''' </summary>
    Private Sub AddComponentPartPackagingScheduleAndRoutings(ByVal oMainCommon As VSACommon, ByVal Common As VSACommon)

        Dim bIsDevServer As Boolean
        Dim bIsTestServer As Boolean
        Dim oMultilevelBom As MultilevelBom
        Dim oWindowCheck As AWindow
        Dim oMultilevelBom2 As MultilevelBom

        'Check to see if on server
        bIsDevServer = CSSharedFunctions.CC_IsUserOnDevServer(oMainCommon.Windows(0))
        ' Both checks use the first window of oMainCommon and run once, before the loops, so it
        ' must have at least one window.
        bIsTestServer = CSSharedFunctions.CC_IsUserOnTestServer(oMainCommon.Windows(0))

        'Need to add the .PT_XXX and .RTG_XXX part ids when add PartComp to MkPart
        ' we do not want to do this if we are about to insert part-part on MkPart, not RqPart (which is what we are working with)
        For Each oMultilevelBom In Common.MultiLevelBOM
            'Add the additional PartPackingSchedule and Routing information from the PartComp
            ' associated with the MkPart/Bom in the Source revision so that the PartComp information
            ' will carry forward with the TargetRelease
            If (bIsDevServer Or bIsTestServer) Then
                'Add the loose parts associated with PKSection64.vb
                AddLoosePartsRoutings(oMainCommon, Common, oMultilevelBom)
            Else
                'Add the MkParts associated with PKSection64.vb
                AddComponentPartPackagingScheduleAndRoutings2(oMainCommon, Common, oMultilevelBom)
            End If
        Next

        'PAR2762 - needed to add this code
        For Each oWindowCheck In Common.Windows
            For Each oMultilevelBom2 In oWindowCheck.MultiLevelBOM
                'Add the additional PartPackingSchedule and Routing information from the PartComp
                ' associated with the MkPart/Bom in the Source revision so that the PartComp information
                ' will carry forward with the TargetRelease
                If (bIsDevServer Or bIsTestServer) Then
                    'Add the loose parts associated with PKSection64.vb
                    AddLoosePartsRoutings(oMainCommon, Common, oMultilevelBom2)
                Else
                    'Add the MkParts associated with PKSection64.vb
                    AddComponentPartPackagingScheduleAndRoutings2(oMainCommon, Common, oMultilevelBom2)
                End If
            Next
        Next oWindowCheck
    End Sub

#End Region

End Class
