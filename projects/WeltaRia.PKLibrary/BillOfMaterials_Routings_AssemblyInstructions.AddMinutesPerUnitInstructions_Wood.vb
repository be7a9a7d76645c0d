' Adds a "Minutes Per Unit" assembly instruction, quantity 1, to each wood window's first "Unit"
' bill-of-materials node, its combination children and its sill or removable grandchildren. If no
' sill has been counted yet, nodes from the shared common bill whose names start with "Sill " get
' the instruction instead.
Imports TormeVex

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary
#Region " Add Minutes Per Unit Assembly Instructions "

#Region " Add Minutes Per Unit Assembly Instructions - Wood "
    Private Sub AddMinutesPerUnitInstructions_Wood(ByVal Common As VSACommon)
        Dim strRecessedUnitsConfigured As String = ""
        Dim CntSill As Single = 0

        For Each objUnitWindow As AWindow In Common.Windows
            Dim strProductionUNIT As String = GetProductionLine_Units_Wood(objUnitWindow, "Unit")
            strRecessedUnitsConfigured &= strProductionUNIT & ", "

            For Each objMlbom_Unit As MultilevelBom In objUnitWindow.MultiLevelBOM
                If objMlbom_Unit.Name = "Unit" Then
                    AddNewAssemblyInstruction(objMlbom_Unit, "MPU Units", 1)

                    For Each objMlbom_Combo As MultilevelBom In objMlbom_Unit
                        If objMlbom_Combo.Name.Contains("Combination") Then
                            AddNewAssemblyInstruction(objMlbom_Combo, "MPU Units", 1)
                        End If
                        ' Grandchildren are scanned under every child of the unit, not only under
                        ' combination children.
                        For Each objMlbom_Sill As MultilevelBom In objMlbom_Combo
                            If objMlbom_Sill.Name = "Sill" Then
                                AddNewAssemblyInstruction(objMlbom_Sill, "MPU Units", 1)
                                CntSill += 1
                            End If
                            ' A node whose name contains "Removable" gets the instruction even
                            ' when it is not named "Sill".
                            If objMlbom_Sill.Name.Contains("Removable") Then
                                AddNewAssemblyInstruction(objMlbom_Sill, "MPU Units", 1)
                            End If
                        Next
                    Next
                    ' Only the first node named "Unit" in each window is processed.
                    Exit For
                End If
            Next
            ' CntSill is never reset between windows, so the fallback runs only until a sill is
            ' found. For example, if window 1 has no sill, it gets the fallback, but once window 2
            ' has one, no later window gets it.
            If CntSill = 0 Then
                For Each obj As MultilevelBom In Common.MultiLevelBOM
                    If obj.Name.StartsWith("Sill ") Then
                        AddNewAssemblyInstruction(obj, "MPU Units", 1)
                    End If
                Next
            End If
        Next
    End Sub

#End Region

#End Region

End Class
