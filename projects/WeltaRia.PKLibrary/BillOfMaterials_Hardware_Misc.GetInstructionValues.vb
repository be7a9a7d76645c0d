' Reads an instruction's value as text or as a Single, with an empty string or zero standing in
' when the instruction is Nothing.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Hardware_Misc : Inherits WeltaRia.VSAPKLibrary

    Private Function GetInstructionValues(ByVal oInstruction As MultilevelBomInstruction) As String
        If oInstruction Is Nothing Then
            GetInstructionValues = ""
            Exit Function
        End If
        GetInstructionValues = oInstruction.Value
    End Function

    Private Function GetInstructionValues_Numeric(ByVal oInstruction As MultilevelBomInstruction) As Single
        If oInstruction Is Nothing Then
            GetInstructionValues_Numeric = 0
            Exit Function
        End If
        ' Non-numeric text such as "abc" returns 0 instead of letting CSng throw, so callers
        ' cannot tell it apart from a missing instruction.
        If IsNumeric(oInstruction.Value) = False Then
            GetInstructionValues_Numeric = 0
        Else
            GetInstructionValues_Numeric = CSng(oInstruction.Value)
        End If
    End Function

End Class
