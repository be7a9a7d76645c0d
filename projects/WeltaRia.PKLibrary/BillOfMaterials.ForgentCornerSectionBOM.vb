' Builds bill-of-materials instructions for display units by walking each window's multilevel BOM
' in the common object. Both routines mark the "Glass" assembly and three levels under "Unit" with
' a removal instruction. They read the stock part number question from the window's parent
' wrapping, add a stock part and assembly instructions when a real number is given, and copy
' question answers onto the Unit. They then call AFilterUnitBOMAssemblies once per window. The
' corner section routine always adds a Common Instructions BOM, picks between the 2100W and 2100M
' instruction sets, and sorts instructions last; the tabletop routine adds Common Instructions
' only for a stock part and finishes each Unit with TableTopDisplay_AddPartsAndRoutings.
Imports TormeVex
Imports WeltaRia
Imports System.Math

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Builds the corner section BOM. Glass and everything up to three levels under Unit are marked
    ''' for removal. Unit gets the stock part if one is chosen, plus question answers, routings and
    ''' a Common Instructions BOM. A Manawa route replaces the Bradedor release only when the part
    ''' question is visible with no usable part number.
    ''' </summary>
    Private Sub ForgentCornerSectionBOM(ByVal common As Object)
        ' One removal instruction object is built once and attached to every assembly that should
        ' be dropped; its value string is passed through as is and is not interpreted here.
        Dim RemoveAssembly As New TormeVex.MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        ' StandOrHT holds the Work Order Type for the Unit being processed; it is declared outside
        ' the window loop but cleared again for each Unit before it is read.
        Dim StandOrHT As String = ""
        ' common is declared as Object, so windows, Windows and MultiLevelBOM are resolved late at
        ' run time. Each window is processed completely, ending with its filter call after every
        ' assembly in it has been marked and filled, before the next window starts.
        For Each window As AWindow In common.windows
            'remove the needed assemblies in this window
            For Each assembly As TormeVex.MultilevelBom In window.MultiLevelBOM
                ' Only assemblies named exactly "Glass" or "Unit" are touched; any other top-level
                ' assembly in the window passes through unchanged.
                If assembly.Name = "Glass" Then
                    assembly.Instructions.Add(RemoveAssembly)
                ElseIf assembly.Name = "Unit" Then
                    ' The nesting reaches the children, grandchildren and great-grandchildren of
                    ' Unit. The Unit itself is never marked, and nothing four or more levels down
                    ' gets a removal instruction from this loop.
                    For Each subBom1 As TormeVex.MultilevelBom In assembly
                        subBom1.Instructions.Add(RemoveAssembly)
                        For Each SubBom2 As TormeVex.MultilevelBom In subBom1
                            SubBom2.Instructions.Add(RemoveAssembly)
                            For Each SubBom3 As TormeVex.MultilevelBom In SubBom2
                                SubBom3.Instructions.Add(RemoveAssembly)
                            Next
                        Next
                    Next


                    ' This defaults to True, so when the wrapping, the group or the question is
                    ' missing or hidden, the Common Instructions below still get the Bradedor
                    ' display label and releasing view, even though no stock part was added.
                    Dim HasStockCornerSectionPart As Boolean = True
                    StandOrHT = ""
                    ' AndAlso stops at the first missing link, so a window without a parent
                    ' wrapping, group or question never dereferences Nothing; a hidden question is
                    ' handled the same as a missing one.
                    If window.ParentWrapping IsNot Nothing AndAlso window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim") IsNot Nothing AndAlso window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number") IsNot Nothing AndAlso window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").Visible = True Then
                        Dim StockCornerSectionPartNumber As String = window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").CurrentStringValue.ToString
                        Dim VendorPartNumber As String = StockCornerSectionPartNumber
                        ' An empty answer and "None - Special Order" both take the Else path.
                        ' Example: with "None - Special Order" selected, no part is added, the
                        ' flag becomes False, and VendorPartNumber still holds "None - Special
                        ' Order", which is later written as the Part Number instruction.
                        If StockCornerSectionPartNumber <> "" And StockCornerSectionPartNumber <> "None - Special Order" Then 'Add the stock corner section part
                            Dim StockCornerSectionPart = New TormeVex.MultilevelBomPart
                            StockCornerSectionPart.Description = "Stock Corner Section"
                            StockCornerSectionPart.ID = StockCornerSectionPartNumber
                            ' The quantity is fixed at one whatever the answers or dimensions; the
                            ' Quantity part instruction below reads this value back.
                            StockCornerSectionPart.Value = 1

                            assembly.Parts.Add(StockCornerSectionPart) 'StockCornerSectionPart

                            'instructions
                            AddNewPartInstruction(StockCornerSectionPart, "1131W - Container Parts List", StockCornerSectionPart.Description)
                            AddNewPartInstruction(StockCornerSectionPart, "Quantity", StockCornerSectionPart.Value)
                            AddNewPartInstruction(StockCornerSectionPart, "Part Type", "Stock Table Top Display")


                            ' VendorPartNumber ends up equal to the answer it was initialized
                            ' with, because ID was set from that same string.
                            VendorPartNumber = StockCornerSectionPart.id
                        Else
                            HasStockCornerSectionPart = False
                        End If

                        'Add instructions for the wrapping and foot
                        AddNewAssembyInstruction(assembly, "Product", "Table Top")
                        AddNewAssembyInstruction(assembly, "Work Center", "Loose Marketing Items")
                        AddNewAssembyInstruction(assembly, "Product Sequence", "Shipping")
                        ' Series is read from the first window of common, not from the window
                        ' being processed, so every Unit gets the first window's series.
                        AddNewAssembyInstruction(assembly, "Series", common.Windows(0).SeriesName.ToString)
                        AddNewAssembyInstruction(assembly, "1072K - Container Label", assembly.Name)

                        ' A chosen stock part sends the Unit to the 2100W view. An empty or
                        ' special-order answer adds route 155, its lead time and the 2100M view
                        ' instead.
                        If HasStockCornerSectionPart = True Then
                            AddNewAssembyInstruction(assembly, "Releasing View", "2100W - Bradedor Displays")
                            AddNewAssembyInstruction(assembly, "2100W - Bradedor Displays", "Display Unit")
                        Else
                            'Add Routing for FC Stock Tabletop Display is from Manawa
                            CSSharedFunctions.BOM_AddRouteCodes(assembly.Routing, "Manawa Displays", 155, 0, 0)
                            ' The Manawa lead time is 1, the same as the Bradedor lead time added
                            ' later.
                            AddNewAssembyInstruction(assembly, "Leadtime Manawa Displays", 1)
                            AddNewAssembyInstruction(assembly, "Releasing View", "2100M - Manawa Displays")
                            AddNewAssembyInstruction(assembly, "2100M - Manawa Displays", "Display Unit")
                        End If

                        ' Written after the branch so the value reflects whichever path ran: the
                        ' part ID for a stock part, otherwise the raw answer text, which may be
                        ' empty.
                        AddNewAssembyInstruction(assembly, "Part Number", VendorPartNumber)
                        Dim LibraryArguments() As Object = {common}
                        ' Both library calls get only common in a one-element argument array and
                        ' are invoked by class name, method name and numeric identifier; they run
                        ' after this Unit's own instructions have been added.
                        LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "AddWrappingAssemblyInstructions", LibraryArguments) 'add wrapping instructions
                        LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddDataWarehouseInstructions", LibraryArguments) 'Add DWRO instruction
                        AddWindowGroupDimensionInstructions(common)
                        ' StandOrHT is cleared for each Unit and set here only when a stock part
                        ' was added to this window.
                        If HasStockCornerSectionPart Then StandOrHT = "Stock Corner Section"
                    End If



                    'add question group instructions here 
                    For Each group As QuestionGroup In common.Windows(0).QuestionGroups
                        For Each Question As Question In group.Questions
                            If group.BackendName <> "Internal Use" Then
                                ' For ordinary groups only visible questions are written. A
                                ' question with a current answer is written by that answer's
                                ' display name whatever its type; otherwise text questions write
                                ' their string even when it is empty, and number questions write
                                ' the float value.
                                If Question.CurrentAnswer IsNot Nothing And Question.Visible = True Then 'check if answer is not nothing
                                    AddNewAssembyInstruction(assembly, Question.DisplayName, Question.CurrentAnswer.DisplayName)
                                ElseIf Question.Visible = True And Question.QuestionType = QuestionTypes.Text Then
                                    AddNewAssembyInstruction(assembly, Question.DisplayName, Question.CurrentStringValue)
                                ElseIf Question.Visible = True And Question.QuestionType = QuestionTypes.Number Then
                                    AddNewAssembyInstruction(assembly, Question.DisplayName, Question.CurrentFloatValue)

                                    'If the question is a number, add the fractional value
                                    'NOTE: We want to exclude (Days) so that it does not throw off our other routing questions.
                                    If IsNumeric(Question.CurrentFloatValue) = True And Not Question.DisplayName.Contains("(Days)") Then
                                        Dim FractionalValue As String = GeneralMath.ConvertDecimalToFraction(CSng(Question.CurrentFloatValue)) & Chr(34)
                                        AddNewAssembyInstruction(assembly, Question.DisplayName & " (Fractional Inches)", FractionalValue)
                                    End If
                                End If
                            ElseIf group.BackendName = "Internal Use" Then
                                If Question.CurrentAnswer IsNot Nothing Then 'Dropdown
                                    AddNewAssembyInstruction(assembly, Question.DisplayName, Question.CurrentAnswer.DisplayName)
                                ElseIf Question.QuestionType = QuestionTypes.Text Then 'Text
                                    Dim HasStockTabletop As String = Question.DisplayName
                                    If Not Question.CurrentStringValue = "" Then
                                        AddNewAssembyInstruction(assembly, Question.DisplayName, Question.CurrentStringValue)
                                    End If
                                ElseIf Question.QuestionType = QuestionTypes.Number Then 'Number
                                    AddNewAssembyInstruction(assembly, Question.DisplayName, Question.CurrentFloatValue)

                                    'If the question is a number, add the fractional value
                                    If IsNumeric(Question.CurrentFloatValue) = True Then
                                        Dim FractionalValue As String = GeneralMath.ConvertDecimalToFraction(CSng(Question.CurrentFloatValue)) & Chr(34)
                                        AddNewAssembyInstruction(assembly, Question.DisplayName & " (Fractional Inches)", FractionalValue)
                                    End If
                                End If
                            End If
                        Next
                    Next


                    'Add the routings
                    Dim routing As ArrayList = assembly.Routing
                    ' The Bradedor placement route and lead time are added to every Unit. In the
                    ' Manawa branch above, the assembly ends up with both the Manawa route 155 and
                    ' this Bradedor route 146.
                    CSSharedFunctions.BOM_AddRouteCodes(routing, "Bradedor Displays", 146, 0, 0) 'Placement Center
                    AddNewAssembyInstruction(assembly, "Leadtime Bradedor Displays", 1)

                    ' A new Common Instructions BOM is created and appended to common for each
                    ' Unit assembly processed, so a common whose windows hold several Unit
                    ' assemblies collects one such BOM per Unit.
                    Dim CommonInstructions As TormeVex.MultilevelBom = New TormeVex.MultilevelBom("Common Instructions", 1.0F)
                    CommonInstructions.Description = "Common Instructions"
                    AddNewAssembyInstruction(CommonInstructions, "Assembly Description", "Common Instructions")
                    AddNewAssembyInstruction(CommonInstructions, "Production Line", "Custom Display Unit")
                    AddNewAssembyInstruction(CommonInstructions, "Loose", "Order Loose")

                    ' Uses the same flag that picked the Unit's releasing view, so both stay
                    ' consistent: the 1232K label goes with 2100W, and the 1016M label goes with
                    ' 2100M.
                    If HasStockCornerSectionPart Then
                        AddNewAssembyInstruction(CommonInstructions, "1232K - Display Shipping Label", "Display Unit")
                        AddNewAssembyInstruction(CommonInstructions, "Releasing View", "2100W - Bradedor Displays")
                    Else
                        AddNewAssembyInstruction(CommonInstructions, "1016M - Shipping Label", "Custom Display Unit")
                        AddNewAssembyInstruction(CommonInstructions, "Releasing View", "2100M - Manawa Displays")
                    End If

                    common.MultiLevelBOM.Add(CommonInstructions)

                    ' Example: when the wrapping question is missing, StandOrHT stays empty and
                    ' Work Order Type becomes "Custom Display Unit", even though labels and
                    ' releasing view take the 2100W path. Only a stock part that was actually
                    ' added yields "Stock Corner Section".
                    If StandOrHT = "" Then StandOrHT = "Custom Display Unit"
                    AddNewAssembyInstruction(CommonInstructions, "Work Order Type", StandOrHT)
                    If common.MultiLevelBOM.Count > 0 Then SortAssemblyInstructions(common, CommonInstructions)

                    ' Sorting comes after every instruction for this Unit has been added,
                    ' including library calls and question answers, so the sorted order covers all
                    ' of them. Only the Unit, its direct child BOMs and their parts are sorted;
                    ' deeper levels keep their insertion order.
                    SortAssemblyInstructions(common, assembly) 'sort the bom's instructions
                    For Each part As TormeVex.MultilevelBomPart In assembly.Parts
                        part.Instructions.Sort()
                    Next
                    For Each bom As TormeVex.MultilevelBom In assembly
                        SortAssemblyInstructions(common, bom)
                        For Each part As TormeVex.MultilevelBomPart In bom.Parts
                            part.Instructions.Sort()
                        Next
                    Next

                End If

            Next
            'remove the needed items here.
            AFilterUnitBOMAssemblies(window)
        Next
        'add the work order descriptiosn here
        WorkOrderDescriptions(common, common)
    End Sub

    ''' <summary>
    ''' Marks Glass and the three levels under Unit for removal, as the corner section routine does.
    ''' It builds the stock part, its instructions, the Common Instructions BOM and work order
    ''' descriptions only when the wrapping's stock part question is visible and holds a real part
    ''' number. Without one, the Unit still gets question answer instructions and is passed on to
    ''' TableTopDisplay_AddPartsAndRoutings. There is no alternate releasing path and no sorting
    ''' step here.
    ''' </summary>
    Private Sub StockTableTopBOM(ByVal common As Object)
        Dim RemoveAssembly As New TormeVex.MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        For Each window As AWindow In common.windows
            'remove the needed assemblies in this window
            For Each assembly As TormeVex.MultilevelBom In window.MultiLevelBOM
                If assembly.Name = "Glass" Then
                    assembly.Instructions.Add(RemoveAssembly)
                ElseIf assembly.Name = "Unit" Then 'Needed to remove the instructions for DWRO.
                    For Each subBom1 As TormeVex.MultilevelBom In assembly
                        subBom1.Instructions.Add(RemoveAssembly)
                        For Each SubBom2 As TormeVex.MultilevelBom In subBom1
                            SubBom2.Instructions.Add(RemoveAssembly)
                            For Each SubBom3 As TormeVex.MultilevelBom In SubBom2
                                SubBom3.Instructions.Add(RemoveAssembly)
                            Next
                        Next
                    Next

                    If window.ParentWrapping IsNot Nothing AndAlso window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim") IsNot Nothing AndAlso window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number") IsNot Nothing AndAlso window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").Visible = True Then
                        Dim StockTableTopPartNumber As String = window.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").CurrentStringValue.ToString
                        ' Same rule as in the corner section routine: an empty answer or "None -
                        ' Special Order" skips this whole block, so that Unit gets no part, no
                        ' route 146, no Common Instructions BOM and no work order descriptions.
                        If StockTableTopPartNumber <> "" And StockTableTopPartNumber <> "None - Special Order" Then 'Add the stock table top part
                            ' part is declared as Object, so its members are resolved at run time;
                            ' member names are not case-sensitive in Visual Basic, so part.id and
                            ' part.ID name the same member.
                            Dim part As Object = New TormeVex.MultilevelBomPart
                            part.Description = "Stock Tabletop Display"
                            part.ID = StockTableTopPartNumber
                            part.Value = 1

                            assembly.Parts.Add(part)

                            'INSTRUCTIONS THAT NEED TO OCCUR ONCE PER BOM
                            Dim CommonInstructions As TormeVex.MultilevelBom = New TormeVex.MultilevelBom("Common Instructions", 1.0F)
                            CommonInstructions.Description = "Common Instructions"
                            AddNewAssembyInstruction(CommonInstructions, "Assembly Description", "Common Instructions")
                            AddNewAssembyInstruction(CommonInstructions, "Production Line", "Loose Components Parts")
                            AddNewAssembyInstruction(CommonInstructions, "Mac-Pac Order Base Line Number", "N/A")

                            AddNewAssembyInstruction(assembly, "Product", "Table Top")
                            AddNewAssembyInstruction(assembly, "Work Center", "Loose Marketing Items")
                            AddNewAssembyInstruction(assembly, "Product Sequence", "Shipping")
                            AddNewAssembyInstruction(assembly, "Series", common.Windows(0).SeriesName.ToString)
                            AddNewAssembyInstruction(CommonInstructions, "Releasing View", "2100W - Bradedor Displays")
                            AddNewAssembyInstruction(CommonInstructions, "Loose", "Order Loose")
                            AddNewAssembyInstruction(assembly, "1072K - Container Label", assembly.Name)

                            ' The Common Instructions BOM is appended through window.ParentCommon
                            ' rather than through the common argument, and only inside this
                            ' stock-part branch.
                            window.ParentCommon.MultiLevelBOM.Add(CommonInstructions)

                            CSSharedFunctions.BOM_AddRouteCodes(assembly.Routing, "Bradedor Displays", 146, 0, 0) 'Placement Center
                            AddNewAssembyInstruction(assembly, "Leadtime Bradedor Displays", 1)
                            AddNewAssembyInstruction(assembly, "Releasing View", "2100W - Bradedor Displays")
                            AddNewAssembyInstruction(assembly, "2100W - Bradedor Displays", "Display Unit")

                            AddNewPartInstruction(part, "1131W - Container Parts List", part.Description)
                            AddNewPartInstruction(part, "Quantity", part.Value)
                            AddNewPartInstruction(part, "Part Type", "Stock Table Top Display")

                            AddNewAssembyInstruction(assembly, "Part Number", part.id)

                            Dim LibraryArguments() As Object = {common}

                            'add wrapping instructions
                            LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "AddWrappingAssemblyInstructions", LibraryArguments)

                            'Add DWRO instruction
                            LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddDataWarehouseInstructions", LibraryArguments)

                            'Add Group Dimensions
                            AddWindowGroupDimensionInstructions(common)

                            AddNewAssembyInstruction(CommonInstructions, "1232K - Display Shipping Label", "Display Unit")
                            AddNewAssembyInstruction(CommonInstructions, "Work Order Type", "Stock Tabletop")

                            ' Work order descriptions are generated here, once for each Unit that
                            ' received a stock part, after all the instructions above exist; the
                            ' corner section routine instead calls this once after all windows.
                            WorkOrderDescriptions(common, common) 'add the work order descriptiosn here
                        End If
                    End If

                    'add question group instructions here 
                    For Each group As QuestionGroup In common.Windows(0).QuestionGroups
                        For Each Question As Question In group.Questions
                            If group.BackendName <> "Internal Use" Then
                                If Question.CurrentAnswer IsNot Nothing And Question.Visible = True Then 'check if answer is not nothing
                                    AddNewAssembyInstruction(assembly, Question.DisplayName, Question.CurrentAnswer.DisplayName)
                                ElseIf Question.Visible = True And Question.QuestionType = QuestionTypes.Text Then
                                    AddNewAssembyInstruction(assembly, Question.DisplayName, Question.CurrentStringValue)
                                ElseIf Question.Visible = True And Question.QuestionType = QuestionTypes.Number Then
                                    AddNewAssembyInstruction(assembly, Question.DisplayName, Question.CurrentFloatValue)

                                    'If the question is a number, add the fractional value
                                    'NOTE: We want to exclude (Days) so that it does not throw off our other routing questions.
                                    If IsNumeric(Question.CurrentFloatValue) = True And Not Question.DisplayName.Contains("(Days)") Then
                                        Dim FractionalValue As String = GeneralMath.ConvertDecimalToFraction(CSng(Question.CurrentFloatValue)) & Chr(34)
                                        AddNewAssembyInstruction(assembly, Question.DisplayName & " (Fractional Inches)", FractionalValue)
                                    End If
                                End If
                            ElseIf group.BackendName = "Internal Use" Then
                                If Question.CurrentAnswer IsNot Nothing Then 'Dropdown
                                    AddNewAssembyInstruction(assembly, Question.DisplayName, Question.CurrentAnswer.DisplayName)
                                ElseIf Question.QuestionType = QuestionTypes.Text Then 'Text
                                    Dim HasStockTabletop As String = Question.DisplayName
                                    If Not Question.CurrentStringValue = "" Then
                                        AddNewAssembyInstruction(assembly, Question.DisplayName, Question.CurrentStringValue)
                                    End If
                                ElseIf Question.QuestionType = QuestionTypes.Number Then 'Number
                                    AddNewAssembyInstruction(assembly, Question.DisplayName, Question.CurrentFloatValue)

                                    'If the question is a number, add the fractional value
                                    If IsNumeric(Question.CurrentFloatValue) = True Then
                                        Dim FractionalValue As String = GeneralMath.ConvertDecimalToFraction(CSng(Question.CurrentFloatValue)) & Chr(34)
                                        AddNewAssembyInstruction(assembly, Question.DisplayName & " (Fractional Inches)", FractionalValue)
                                    End If
                                End If
                            End If
                        Next
                    Next

                    ' Called for each Unit after its question answers have been written, with both
                    ' common and the current window.
                    TableTopDisplay_AddPartsAndRoutings(common, window)

                End If
            Next
            'remove the needed items here.
            AFilterUnitBOMAssemblies(window)
        Next
    End Sub

End Class
