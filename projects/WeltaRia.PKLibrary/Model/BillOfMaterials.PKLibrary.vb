' Members of WeltaRia.PKLibrary's BillOfMaterials (PK library 240) that its pieces call and no given file holds, written from their callers.

Partial Public Class BillOfMaterials

    ''' <summary>An instruction's value, "" when the template has no such instruction (as GetInstructionValues reads it); piece 88 calls it so.</summary>
    Private Function CheckForNothing(ByVal oInstruction As MultilevelBomInstruction) As String
        Return GetInstructionValues(oInstruction)
    End Function

    ''' <summary>
    ''' An additional line's items applied to a common (as AdditionalLinesBOM moves the mull kits
    ''' and complementary items of the common's own and its mull group's lines to it): a copy of
    ''' each of the line's assemblies, with their parts, routings and sub-assemblies, joins the
    ''' common's bill. No given file tells what a line taken from another common (the flag) changes, so
    ''' the flag is not read.
    ''' </summary>
    Private Sub AdditionalLinesBOM2(ByVal oAdditionalLine As AVSACommon, ByVal common As AVSACommon, ByVal bFromOtherCommon As Boolean)
        For Each oAssembly As MultilevelBom In oAdditionalLine.MultiLevelBOM
            common.MultiLevelBOM.Add(AdditionalLinesBOM2_CopyAssembly(oAssembly))
        Next
    End Sub

    Private Function AdditionalLinesBOM2_CopyAssembly(ByVal oAssembly As MultilevelBom) As MultilevelBom
        Dim oCopy As MultilevelBom = CopyBOMAssemblies(Nothing, oAssembly, True, True)
        For Each oSubAssembly As MultilevelBom In oAssembly
            oCopy.Add(AdditionalLinesBOM2_CopyAssembly(oSubAssembly))
        Next
        Return oCopy
    End Function

End Class
