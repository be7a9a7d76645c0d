' What the BillOfMaterials_Routings_AssemblyInstructions pieces name and no project holds.
Partial Public Class BillOfMaterials_Routings_AssemblyInstructions

    ''' <summary>The product type of a plant-on unit, which keeps its series' production line.</summary>
    Private Const PT_PLANT_ON As ProductTypes = ProductTypes.PlantOn

    ''' <summary>A trace line of the routing steps.</summary>
    Private Sub DebugLog(ByVal Message As String)
        System.Diagnostics.Debug.WriteLine(Message)
    End Sub

    ''' <summary>A schedule step's name: its title and the window's product sequence, joined by " - ".</summary>
    Private Function AppendInstructionSequence(ByVal Title As String, ByVal Sequence As String) As String
        Return Title & " - " & Sequence
    End Function

    ''' <summary>
    ''' A condition of the unit's BOM conditions table. No project fills that table or gives its
    ''' layout, so no condition is found: "".
    ''' </summary>
    Private Function Retrieve_BOM_Condition_Value(ByVal Conditions As System.Data.DataTable, ByVal Model As String, ByVal Quantity As String,
                                                  ByVal Kind As String, ByVal Condition As String) As String
        Return ""
    End Function

End Class
