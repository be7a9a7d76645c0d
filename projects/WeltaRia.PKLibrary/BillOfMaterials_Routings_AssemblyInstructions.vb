' Adds routing and assembly-instruction steps to a bill of materials: one entry runs the shared
' BOM routine for a window and returns "0", the other adds instructions after the common BOM is
' calculated.
Imports System.Data.SqlClient
Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits WeltaRia.VSAPKLibrary
    Public Function CustomBOMValue_Routings_AssemblyInstructions(ByVal oWindow As WeltaRia.Window, ByVal FunctionName As String, ByVal PartID As Integer, ByVal AssemblyID As Integer) As String
        Dim boolTest As Boolean
        boolTest = CSSharedFunctions.CC_RunBOM(oWindow)
        Return "0"

    End Function
    Public Sub CSAfterCommonBOMCalculated_Routings_AssemblyInstructions(common As WeltaRia.AVSACommon)
        ' Only the first window decides vinyl status, checked before any instructions are added.
        Dim boolIsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(common.Windows(0))
        AddAssemblyInstructions(common)
        ' Non-vinyl builds receive only the general assembly instructions.
        If boolIsVinyl Then
            SawWelderInstructions(common)
            AddInstallationInstructionsAssemblyAndParts_Vinyl(common)
        End If
    End Sub
End Class
