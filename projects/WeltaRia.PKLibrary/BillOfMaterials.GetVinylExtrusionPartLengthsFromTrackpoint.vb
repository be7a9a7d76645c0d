' Gathers bill-of-materials parts that carry both a "Cut Length" and a "Part Length" instruction
' and passes them to LookupIMValue_PartList under "Length". It also attaches purchasing
' instructions to door slide and door hardware parts. The gathering walks each window's multilevel
' BOMs three levels deep and the job-level BOMs two levels deep, collecting into one list.
' Purchasing instructions are added by matching part IDs and recursing through every subassembly.
Imports System.Windows.Forms.Application
Imports System
Imports ZALDETIA.DataLayer
Imports TormeVex
Imports ZALDETIA.ClassLibrary
Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Methods"



#Region " Shared Methods  "


    'Created 12/11/15
    Private Sub GetVinylExtrusionPartLengthsFromTrackpoint(ByVal Common As Object)
        ' One list collects every match in walk order, and nothing here removes duplicates.
        Dim oRampartVinylExtrusions As New MultilevelBomPartList
        Dim i As Integer
        ' Common is late-bound as Object, so Windows, MultiLevelBOM and their counts are resolved
        ' at run time, and a missing member throws then.
        For i = 0 To Common.Windows.Count - 1
            For Each MultilevelBom As MultilevelBom In Common.Windows(i).MultiLevelBOM
                For Each Part As MultilevelBomPart In MultilevelBom.Parts
                    If Part.Instructions("Cut Length") IsNot Nothing And Part.Instructions("Part Length") IsNot Nothing Then
                        oRampartVinylExtrusions.Add(Part)
                    End If
                Next
                For Each SubAssembly As MultilevelBom In MultilevelBom
                    For Each Part As MultilevelBomPart In SubAssembly.Parts
                        If Part.Instructions("Cut Length") IsNot Nothing And Part.Instructions("Part Length") IsNot Nothing Then
                            oRampartVinylExtrusions.Add(Part)
                        End If
                    Next
                    ' This third level covers children of subassemblies, and anything deeper under
                    ' a window is not inspected.
                    For Each SubAssembly1 As MultilevelBom In SubAssembly
                        For Each Part As MultilevelBomPart In SubAssembly1.Parts
                            If Part.Instructions("Cut Length") IsNot Nothing And Part.Instructions("Part Length") IsNot Nothing Then
                                oRampartVinylExtrusions.Add(Part)
                            End If
                        Next
                    Next
                Next
            Next
        Next

        ' Job-level BOMs are walked only to their direct subassemblies, one level shallower than
        ' the window walk.
        For Each MultilevelBom As MultilevelBom In Common.MultiLevelBOM
            For Each Part As MultilevelBomPart In MultilevelBom.Parts
                If Part.Instructions("Cut Length") IsNot Nothing And Part.Instructions("Part Length") IsNot Nothing Then
                    oRampartVinylExtrusions.Add(Part)
                End If
            Next
            For Each SubAssembly As MultilevelBom In MultilevelBom
                For Each Part As MultilevelBomPart In SubAssembly.Parts
                    If Part.Instructions("Cut Length") IsNot Nothing And Part.Instructions("Part Length") IsNot Nothing Then
                        oRampartVinylExtrusions.Add(Part)
                    End If
                Next
            Next
        Next
        ' The lookup is skipped when no part qualified, such as a job with no length-bearing
        ' parts.
        If oRampartVinylExtrusions.Count > 0 Then
            oRampartVinylExtrusions = LookupIMValue_PartList(Common, oRampartVinylExtrusions, "Length")
        End If
    End Sub

    'Created 9/2/15 
    Private Sub zAdd_PurchasingInstructions(ByVal oAssembly As MultilevelBom)

        For Each oPart As MultilevelBomPart In oAssembly.Parts

            'Insert SlideWorks door slide purch. instruction
            If oPart.ID = "DoorComponent-SlideWorks" OrElse oPart.ID = "Hardware-SlideWorks" Then
                ' A part ID can match at most one of the two checks, so each part gets at most one
                ' instruction per visit.
                Call AddNewPartInstruction(oPart, "2043W - SlideWorks", "-")
            End If

            'Insert extended lead time purch. instruction for Baldwin or AshleyNorton door hardware
            If oPart.ID = "Hardware-Baldwin" Or oPart.ID = "Hardware-AshleyNorton" Then
                Call AddNewPartInstruction(oPart, "2109W - Extended Lead Time Swing Door Hardware", "-")
            End If
        Next

        ' Recursion stops at assemblies with no children, so every depth is covered, unlike the
        ' fixed-depth walk above.
        For Each MultilevelSubAssembly As MultilevelBom In oAssembly
            'Nested call to this method to handle recursion through subassemblies.
            Call zAdd_PurchasingInstructions(MultilevelSubAssembly)
        Next

    End Sub

#End Region

#End Region 'Methods
End Class
