' Members of WeltaRia.PKLibrary's BillOfMaterials_Frame_Sash that its pieces call and no given file holds, or call in a form no piece holds,
' written from their callers. Where no given file gives a rule, the body is the plainest one (the README names each).

Partial Public Class BillOfMaterials_Frame_Sash

    ''' <summary>The door slab's sub-unit and product constants that the panel instructions compare with.</summary>
    Private Class VSAConstants
        Public Class SubUnitConstants
            Public Const Stile As SubUnitTypes = SubUnitTypes.Stile
            Public Const Rail As SubUnitTypes = SubUnitTypes.Rail
            Public Const IntermediateRail As SubUnitTypes = SubUnitTypes.IntermediateRail
            Public Const IntermediateStile As SubUnitTypes = SubUnitTypes.IntermediateStile
            Public Const RecPanel As SubUnitTypes = SubUnitTypes.WoodPanel
        End Class
        Public Class ProductTypeConstants
            Public Const MANU_HingedPatioDoor As ProductTypes = ProductTypes.HingedPatioDoor
        End Class
    End Class

    ''' <summary>The frame's mass centre; the vinyl frame declares one and sets nothing on it.</summary>
    Private Class FrameMassCenterInfo
    End Class

    ''' <summary>Whether a single dependent unit keeps its loose accessory groove fillers; nothing sets it.</summary>
    Private bIsDependent_Single As Boolean

    ''' <summary>A measure as a fraction of an inch (TormeVex's GeneralMath), which piece 32 calls by its name alone.</summary>
    Private Shared Function ConvertDecimalToFraction(ByVal value As Double, Optional ByVal tolerance As Double = 0.015625, Optional ByVal direction As GeneralMath.RoundDirection = GeneralMath.RoundDirection.Nearest) As String
        Return GeneralMath.ConvertDecimalToFraction(value, tolerance, direction)
    End Function

    ''' <summary>The mull pieces' form of AddNewAssembyInstruction: an instruction added to a list that a part takes later.</summary>
    Private Sub AddNewAssembyInstruction(ByVal oInstructions As MultilevelBomInstructionList, ByVal strInstructionName As String, ByVal strValue As String)
        oInstructions.Add(New MultilevelBomInstruction(strInstructionName, strValue))
    End Sub

    ''' <summary>The integral mull parts of a vinyl frame; no given file gives the rule, so it allocates none.</summary>
    Private Function VinylAllocateMullParts(ByVal oWindow As AWindow, ByVal oFrameAssembly As MultilevelBom, ByVal oMullList As MullList) As MultilevelBomPartList
        Return New MultilevelBomPartList
    End Function

    ''' <summary>The direct set picture frame's parts; no given file gives the rule, so it adds none.</summary>
    Private Sub CreateBOMParts_TransomsStudioPicture_Frame_NEW(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs() As CompSegment, ByVal sWindowProductName As String)
    End Sub

    ''' <summary>The hung window's frame parts; no given file gives the rule, so it adds none.</summary>
    Private Sub CreateBOMParts_DoubleHung_Frame(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs() As CompSegment)
    End Sub

End Class

''' <summary>The string helpers the casing pieces call.</summary>
Public Class SharedFunctions

    ''' <summary>The value as text; nothing gives an empty string.</summary>
    Public Shared Function StringOf(ByVal Value As Object) As String
        If Value Is Nothing Then Return ""
        Return Value.ToString
    End Function

End Class
