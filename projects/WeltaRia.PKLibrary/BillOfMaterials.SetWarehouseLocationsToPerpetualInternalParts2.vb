' Walks multilevel bill-of-materials trees depth first and tags parts and assemblies with
' warehouse location, inventory and lead-time instructions, using item master lookups and routing
' data. Each recursive routine handles the parts or instructions of one assembly and then calls
' itself on each child assembly, so one call on a top-level assembly covers its whole subtree.
' Warehouse locations come from one of two sources: the lowest qualifying sequence number among
' the workstations in an assembly's routing, or a fixed table keyed by a production line name that
' a library class function returns. For lead-time offsets, route codes are collected from every
' top-level and window BOM into one shared list before any assembly is adjusted.
Option Strict Off
Option Explicit On
Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Common and MainCommon are only passed on to the recursive call. Each assembly uses its own
    ''' routing to choose the location for its own parts.
    ''' </summary>
    Private Sub SetWarehouseLocationsToPerpetualInternalParts2(ByVal oAssembly As CommonLibrary.MultilevelBom, ByRef Common As AVSACommon, ByRef MainCommon As AVSACommon)
        Dim oPartsList As New CommonLibrary.MultilevelBomPartList
        Dim oPart As CommonLibrary.MultilevelBomPart
        Dim bIsPerpetual As Boolean
        Dim bIsInternalPart As Boolean
        For Each oPart In oAssembly.Parts
            ' Parts that already have a warehouse location are skipped, so this routine never
            ' overwrites an existing location.
            If oPart.WarehouseLocation = "" Then
                ' The flags are declared outside the loop, so they must be reset for each part.
                bIsPerpetual = False
                bIsInternalPart = False
                Dim table As System.Data.DataTable = BOM_GetFieldsFromItemMasters(LibraryObject, oPart.ID, "Perpetual")
                If table IsNot Nothing Then
                    For Each row As System.Data.DataRow In table.Rows
                        ' The value is compared as the text "True", so a Boolean True in the row
                        ' matches. Every matching row adds its own Perpetual instruction, so
                        ' duplicate item master rows give duplicate instructions.
                        If (row IsNot Nothing) AndAlso (Not IsDBNull(row.Item("Perpetual"))) AndAlso (row.Item("Perpetual").ToString = "True") Then
                            bIsPerpetual = True
                            AddNewPartInstruction(oPart, "Perpetual", "Yes")
                        End If
                    Next row
                End If
                ' The Internal lookup only runs for parts that are not perpetual, so a perpetual
                ' part never also gets an Internal instruction.
                If Not bIsPerpetual Then
                    Dim table1 As System.Data.DataTable = BOM_GetFieldsFromItemMasters(LibraryObject, oPart.ID, "Internal")
                    If table1 IsNot Nothing Then
                        For Each row1 As System.Data.DataRow In table1.Rows
                            If (row1 IsNot Nothing) AndAlso (Not IsDBNull(row1.Item("Internal"))) AndAlso (row1.Item("Internal").ToString = "True") Then
                                bIsInternalPart = True
                                AddNewPartInstruction(oPart, "Internal", "Yes")
                            End If
                        Next row1
                    End If
                End If
                If bIsPerpetual Or bIsInternalPart Then
                    oPartsList.Add(oPart)
                End If
            End If
        Next

        ' Assemblies named "Core Hardware" query workstation locations with this flag False. Every
        ' other assembly queries with True.
        Dim bIsDepartmentLocation As Boolean = True
        If oAssembly.Name = "Core Hardware" Then
            bIsDepartmentLocation = False
        End If

        ' Routing is read only when at least one part in this assembly needs a location.
        If oPartsList.Count > 0 Then
            Dim oBestLocation As Object
            Dim strBestLocation As String = ""
            Dim oDepartmentLocations As ArrayList = oAssembly.Routing
            Dim aBranchManager As New List(Of Object)
            Dim Result As Object
            For Each oWorkstation As CommonLibrary.Scheduling.Workstation In oDepartmentLocations
                Dim oDepartmentLocationList As System.Data.DataTable = BOM_GetWorkstationDepartmentLocations(LibraryObject, oWorkstation.ID, bIsDepartmentLocation)
                If oDepartmentLocationList IsNot Nothing Then
                    For Each Row As System.Data.DataRow In oDepartmentLocationList.Rows
                        ' A row is kept only when its branch code is present and its sequence
                        ' number is numeric, at most 110, not 85 and not 20, and its branch code
                        ' is not "W-NONE". For example, rows (20,A), (30,B), (85,C) and (120,D)
                        ' leave only (30,B).
                        If (Row IsNot Nothing) AndAlso (Row("BranchCode") IsNot Nothing) AndAlso Not IsDBNull(Row("BranchCode")) AndAlso (Row("SequenceNumber") IsNot Nothing) Then
                            If (IsNumeric(Row("SequenceNumber"))) AndAlso (CInt(Row("SequenceNumber")) <= 110) AndAlso (CInt(Row("SequenceNumber")) <> 85) AndAlso (CInt(Row("SequenceNumber")) <> 20) AndAlso (Row("BranchCode").ToString <> "W-NONE") Then
                                ' Each candidate is a two-slot array: slot 0 holds the sequence
                                ' number and slot 1 holds the branch code.
                                Dim oNewRow(1) As Object
                                oNewRow(0) = Row("SequenceNumber")
                                oNewRow(1) = Row("BranchCode")
                                aBranchManager.Add(oNewRow)
                            End If
                        End If
                    Next Row
                End If
            Next oWorkstation

            ' Picks the candidate with the smallest sequence number above 20. Values below 20 can
            ' pass the filter above but are dropped here. The comparison is strict, so on a tie
            ' the first candidate found wins. For sequences 40, 25 and 25, the first 25 is chosen.
            oBestLocation = Nothing
            For Each Result In aBranchManager
                If Result(0) > 20 Then
                    If oBestLocation Is Nothing Then
                        oBestLocation = Result
                    Else
                        If oBestLocation(0) > Result(0) Then
                            oBestLocation = Result
                        End If
                    End If
                End If
            Next Result

            If oBestLocation IsNot Nothing Then
                If Not IsDBNull(oBestLocation(1)) Then
                    strBestLocation = oBestLocation(1)
                End If
            End If
            ' If no candidate qualifies, the collected parts keep their empty location and get no
            ' location instruction.
            If strBestLocation <> "" Then
                For Each ToAssignPart As CommonLibrary.MultilevelBomPart In oPartsList
                    ToAssignPart.WarehouseLocation = strBestLocation
                    AddNewPartInstruction(ToAssignPart, "Warehouse Location Code", strBestLocation)
                Next
            End If
        End If

        ' Child assemblies are processed after this assembly's parts, each with its own routing.
        For Each oAssemblyChild As CommonLibrary.MultilevelBom In oAssembly
            SetWarehouseLocationsToPerpetualInternalParts2(oAssemblyChild, Common, MainCommon)
        Next
    End Sub

    ''' <summary>
    ''' Common is late bound here, and the ValuePairs array is reused for every library call with
    ''' both slots overwritten each time. Window BOMs use the unit production line of their window.
    ''' The shared BOM then gets a wrapping production line looked up per top-level assembly.
    ''' </summary>
    Private Sub SetWarehouseLocationsToParts_Wood(ByVal Common As Object)
        Dim ValuePairs(1) As Object
        For Each oWindow As AWindow In Common.Windows

            'Send the Window and the Profile that you want from the Window...
            '  The order you get...
            '  [0] = Window as a WeltaRia.Awindow ....So use CTYPE(VariableThatHoldsTheValue, WeltaRia.AWindow)
            '  [1] = Profile or Unit (Unit in this case)
            ValuePairs(0) = oWindow
            ' The slot order (window, then "Unit") must match the order that the called library
            ' function reads.
            ValuePairs(1) = "Unit"
            Dim Unit As String = LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", ValuePairs)

            For Each oAssembly As CommonLibrary.MultilevelBom In oWindow.MultiLevelBOM
                GetAllPerpetualParts_SetWorkCenter(Common, oAssembly, Unit)
            Next
        Next

        For Each oAssembly As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
            ' For the wrapping lookup the two slots hold Common and the assembly rather than a
            ' window and a profile name.
            ValuePairs(0) = Common
            ValuePairs(1) = oAssembly
            Dim ProductionLine As String = LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Wrapping_Wood", ValuePairs)
            GetAllPerpetualParts_SetWorkCenter(Common, oAssembly, ProductionLine)
        Next
    End Sub

    ''' <summary>
    ''' Makes two passes over this assembly's parts, one for perpetual parts and one for internal
    ''' parts, then recurses into the children with the same work center. Special-order parts and
    ''' all parts of an assembly named "Glass" are excluded from both passes.
    ''' </summary>
    Private Sub GetAllPerpetualParts_SetWorkCenter(ByVal Common As VSACommon, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal strWorkCenter As String)
        For Each oPart As CommonLibrary.MultilevelBomPart In oAssembly.Parts
            Dim strPartClass As String = GetInstructionValues(oPart.Instructions.Item("Part Class"))
            Dim strPartColor As String = GetInstructionValues(oPart.Instructions.Item("Color"))
            Dim strProfile As String = GetInstructionValues(oPart.Instructions.Item("Profile"))
            ' A part counts as aluminum mill only when its class is "Aluminum Extrusion", its
            ' color is "Mill" and it has a Preferred Vendor instruction. Such parts are left out
            ' of the perpetual pass only. And does not short-circuit, so every operand is
            ' evaluated.
            Dim bIsAluminumMill As Boolean = ((strPartClass = "Aluminum Extrusion") And (strPartColor = "Mill")) And (Not oPart.Instructions.Item("Preferred Vendor") Is Nothing)
            If (Not oPart.SpecialOrder) And (Not oAssembly.Name = "Glass") And (Not bIsAluminumMill) Then
                Dim oPartsList As New CommonLibrary.MultilevelBomPartList
                oPartsList.Add(oPart)

                ' The part is wrapped in a one-item list so the list lookup can be reused. It is
                ' treated as perpetual when the returned list is not empty.
                oPartsList = LookupIMValue_PartList(Common, oPartsList, "Perpetual")
                If oPartsList.Count > 0 Then
                    Dim strLocation As String = ""
                    Dim strDepartment As String = ""
                    ' A work center that matches no case leaves the location and department as
                    ' empty strings, and these are still passed on to AddLocationInstructions.
                    ' Some work centers share a location; for example, "Sliding Window Assembly"
                    ' maps to W12, the same as "Double Hung Assembly".
                    Select Case strWorkCenter
                        Case "Folding Door Assembly" : strLocation = "W15" : strDepartment = "Bradedor Folding Door Assembly"
                        Case "Sliding Patio Door Assembly" : strLocation = "W120" : strDepartment = "Bradedor Sliding Door Assembly"
                        Case "MultiSlide Door Assembly" : strLocation = "W22" : strDepartment = "Bradedor Lift and Slide Assembly"
                        Case "Casement Line" : strLocation = "W34" : strDepartment = "Bradedor Ultra Casement Assembly"
                        Case "Double Hung Assembly" : strLocation = "W12" : strDepartment = "Bradedor Double Hung Final Assembly"
                        Case "Sliding Window Assembly" : strLocation = "W12" : strDepartment = "Bradedor Double Hung Final Assembly"
                        Case "Exterior Door Assembly", "Swing Door Transom Assembly" : strLocation = "W32" : strDepartment = "Bradedor Swing Door Assembly"
                        Case "Direct Set Assembly", "Radius Assembly", "Geometric Assembly", "Radius and Direct Set Assembly" : strLocation = "W28" : strDepartment = "Bradedor Radius Bldg Assembly"
                        Case "Bradedor Specials" : strLocation = "W28" : strDepartment = "Bradedor Radius Bldg Assembly"
                        Case "VistaLuxe Window Assembly" : strLocation = "W40" : strDepartment = "Bradedor Vistaluxe Casement and Direct Sets"
                        Case "VistaLuxe Door Assembly" : strLocation = "W41" : strDepartment = "Bradedor Vistaluxe Doors"
                        Case "Bradedor VistaLuxe Oversized" : strLocation = "W41" : strDepartment = "Bradedor Vistaluxe Doors"
                    End Select
                    ' Each entry in the returned list causes one call, and every call is made for
                    ' oPart itself rather than for the loop variable.
                    For Each oPartInPartList As CommonLibrary.MultilevelBomPart In oPartsList
                        AddLocationInstructions(oPart, strDepartment, strLocation)
                    Next
                End If
            End If
        Next

        ' The internal pass does not apply the aluminum mill exclusion.
        For Each oPart As CommonLibrary.MultilevelBomPart In oAssembly.Parts
            If (Not oPart.SpecialOrder) And (Not oAssembly.Name = "Glass") Then
                Dim oPartsList As New CommonLibrary.MultilevelBomPartList
                oPartsList.Add(oPart)

                oPartsList = LookupIMValue_PartList(Common, oPartsList, "Internal")
                If oPartsList.Count > 0 Then
                    Dim strLocation As String = ""
                    Dim strDepartment As String = ""
                    ' Only the "Exterior Door Assembly" work center assigns a location here, and
                    ' only for assemblies whose name contains "Sill" (case-sensitive).
                    Select Case strWorkCenter
                        Case "Exterior Door Assembly"
                            If oAssembly.Name.Contains("Sill") Then
                                strLocation = "W32-Sills" : strDepartment = "Bradedor Swing Door Sills"
                                AddLocationInstructions(oPart, strDepartment, strLocation)

                            ElseIf oAssembly.Name.Contains("Astragal") Then
                            End If
                    End Select
                End If
            End If
        Next

        ' Children inherit the work center chosen for their top-level assembly.
        For Each oAssemblyChild As CommonLibrary.MultilevelBom In oAssembly
            GetAllPerpetualParts_SetWorkCenter(Common, oAssemblyChild, strWorkCenter)
        Next
    End Sub

    ''' <summary>
    ''' Works on each part of this assembly, then recurses into the child assemblies.
    ''' </summary>
    Private Sub AddInventoryMethodInstructionToParts(ByVal oAssembly As CommonLibrary.MultilevelBom)
        For Each oPart As CommonLibrary.MultilevelBomPart In oAssembly.Parts
            Dim bIsMagic As Boolean
            If GetInstructionValues(oPart.Instructions.Item("Profile")) = "M1773" Then
                bIsMagic = True
            End If

            ' A part without an Inventory Method instruction takes one from the first item master
            ' row with a non-null value. A part that already has one is changed to "PTO" only when
            ' its part type is "Screen Channel" and its Planner starts with "PTO".
            If oPart.Instructions.Item("Inventory Method") Is Nothing Then
                Dim oTable As System.Data.DataTable = BOM_GetFieldsFromItemMasters(LibraryObject, oPart.ID, "MilenixInventoryMethod")
                If oTable IsNot Nothing Then
                    For Each oRow As System.Data.DataRow In oTable.Rows
                        If (oRow IsNot Nothing) AndAlso (oRow.Item("MilenixInventoryMethod") IsNot Nothing) AndAlso Not IsDBNull(oRow.Item("MilenixInventoryMethod")) Then
                            AddNewPartInstruction(oPart, "Inventory Method", oRow.Item("MilenixInventoryMethod").ToString)
                            Exit For
                        End If
                    Next
                    ' Each lookup table is disposed once its rows have been read.
                    oTable.Dispose()
                End If
            Else
                If GetInstructionValues(oPart.Instructions.Item("Part Type")) = "Screen Channel" Then
                    Dim oTable As System.Data.DataTable = BOM_GetFieldsFromItemMasters(LibraryObject, oPart.ID, "Planner")
                    If oTable IsNot Nothing Then
                        For Each oRow As System.Data.DataRow In oTable.Rows
                            If (oRow IsNot Nothing) AndAlso (oRow.Item("Planner") IsNot Nothing) AndAlso CType(oRow.Item("Planner").ToString, String).StartsWith("PTO") Then
                                If oPart.Instructions.Item("Inventory Method") IsNot Nothing Then
                                    oPart.Instructions.Item("Inventory Method").Value = "PTO"
                                End If
                                Exit For
                            End If
                        Next
                        oTable.Dispose()
                    End If
                End If
            End If


            ' Any part whose description contains "Glass" (case-sensitive) gets a Planner
            ' instruction from the first non-null Planner row, whatever happened in the inventory
            ' method step.
            If CType(oPart.Description, String).Contains("Glass") Then
                Dim oTable As System.Data.DataTable = BOM_GetFieldsFromItemMasters(LibraryObject, oPart.ID, "Planner")
                If oTable IsNot Nothing Then
                    For Each oRow As System.Data.DataRow In oTable.Rows
                        If (oRow IsNot Nothing) AndAlso (oRow.Item("Planner") IsNot Nothing) AndAlso Not IsDBNull(oRow.Item("Planner")) Then
                            AddNewPartInstruction(oPart, "Planner", oRow.Item("Planner").ToString)
                            Exit For
                        End If
                    Next
                    oTable.Dispose()
                End If
            End If
        Next

        ' Recursion covers every descendant assembly.
        For Each oAssemblyChild As CommonLibrary.MultilevelBom In oAssembly
            AddInventoryMethodInstructionToParts(oAssemblyChild)
        Next
    End Sub

    ''' <summary>
    ''' All route codes from the shared BOM and from every window BOM are gathered into one list
    ''' first. This lets every assembly's offset count the route codes of the whole set, not just
    ''' its own.
    ''' </summary>
    Private Sub AddLeadTimeOffsetInstructionsToAssemblies(ByVal Common As VSACommon)
        Dim oRouteCodeList As New ArrayList

        For Each oAssembly As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
            GetAllRouteCodesInBOM(oAssembly, oRouteCodeList)
        Next
        For Each oWindow As AWindow In Common.Windows
            For Each oAssembly As CommonLibrary.MultilevelBom In oWindow.MultiLevelBOM
                GetAllRouteCodesInBOM(oAssembly, oRouteCodeList)
            Next
        Next

        For Each oAssembly As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
            AddLeadTimeOffsetInstructionsToAssemblies2(Common, oAssembly, oRouteCodeList)
        Next
        For Each oWindow As AWindow In Common.Windows
            For Each oAssembly As CommonLibrary.MultilevelBom In oWindow.MultiLevelBOM
                AddLeadTimeOffsetInstructionsToAssemblies2(Common, oAssembly, oRouteCodeList)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Handles up to two lead-time instructions per assembly, Purchasing and Supply. For each
    ''' numeric one it adds a separate instruction with " With Offset" appended to the name, and the
    ''' original instruction is left unchanged.
    ''' </summary>
    Private Sub AddLeadTimeOffsetInstructionsToAssemblies2(ByVal Common As VSACommon, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oRouteCodeList As ArrayList)
        Dim oInstructions As New CommonLibrary.MultilevelBomInstructionList
        If Not oAssembly.Instructions.Item("Leadtime Bradedor Purchasing") Is Nothing Then
            oInstructions.Add(oAssembly.Instructions.Item("Leadtime Bradedor Purchasing"))
        End If
        If Not oAssembly.Instructions.Item("Leadtime Bradedor Supply") Is Nothing Then
            oInstructions.Add(oAssembly.Instructions.Item("Leadtime Bradedor Supply"))
        End If

        Dim bIsExtrusionRouted As Boolean
        If GetInstructionValues(oAssembly.Instructions.Item("Extruded Profile")) = "BUAPP" Then bIsExtrusionRouted = True

        For Each oLeadTime As CommonLibrary.MultilevelBomInstruction In oInstructions
            ' Lead times that are not numeric get no offset instruction.
            If IsNumeric(oLeadTime.Value) Then
                Dim iLeadTimeValue As Integer = CInt(oLeadTime.Value)
                Dim bHadOffset As Boolean = False
                Dim iOffsetCount As Integer = 0
                ' Counts the route codes whose schedule sequence number is strictly between 10 and
                ' 90. For sequence numbers 10, 30, 50 and 95 the count is 2.
                For N As Integer = 0 To oRouteCodeList.Count - 1
                    Dim iSequenceNumber As Integer
                    ' Item(N) comes from an ArrayList, so the ID access is late bound.
                    iSequenceNumber = GetScheduleSequenceNumberForRouteCodeID(oRouteCodeList.Item(N).ID)
                    If iSequenceNumber > 0 Then
                        If (iSequenceNumber > 10 And iSequenceNumber < 90) Then
                            iOffsetCount = iOffsetCount + 1
                            bHadOffset = True
                        End If
                    End If
                Next
                If bHadOffset Then
                    ' One unit is subtracted per counted route code. For example, a lead time of 5
                    ' with a count of 2 gives 3.
                    iLeadTimeValue = iLeadTimeValue - iOffsetCount
                End If
                ' The result is clamped at zero, so a lead time of 1 with a count of 3 gives 0
                ' instead of -2.
                If iLeadTimeValue < 0 Then
                    iLeadTimeValue = 0
                End If

                AddNewAssembyInstruction(oAssembly, oLeadTime.Name & " With Offset", iLeadTimeValue)
            End If
        Next

        ' Child assemblies reuse the same route code list, so every assembly in the tree gets the
        ' same offset count.
        For Each oAssemblyChild As CommonLibrary.MultilevelBom In oAssembly
            AddLeadTimeOffsetInstructionsToAssemblies2(Common, oAssemblyChild, oRouteCodeList)
        Next
    End Sub

End Class
