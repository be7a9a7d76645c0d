' Builds the bill-of-materials instructions and shop routings for an Other Milenix Item, but only
' in the Latitude, Windquest, Teutonic and Forgent series. The sub works from the first window's
' first BOM level, which must be named "Unit". It also builds a separate "Common Instructions"
' level and copies answered questions from the window, its sub-units and the wrapping groups onto
' both levels. Routing then depends on the series and on the "Paint Shop-Color" instruction that
' the question loops just produced, so the routing steps must stay after those loops. Finally it
' runs a library routine for every level and workstation pair and writes the work order
' descriptions.
Option Strict Off
Option Explicit On

Imports WeltaRia.VSACommon
Imports WeltaRia.VSAViewer
Imports TormeVex
Imports TormeVex.ZALDETIAHelpers
Imports E = System.Environment

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region " B4Time "

    ''' <summary>
    ''' Builds the production instructions for an Other Milenix Item in the Latitude, Windquest,
    ''' Teutonic and Forgent series and returns early for any other series. Every answered question
    ''' goes onto both the unit level and a separate Common Instructions level.
    ''' </summary>
    Private Sub OtherMilenixItemBOM_Vinyl(ByVal Common As WeltaRia.VSACommon)
        'ensure the correct series
        If Not Common.Windows(0).SeriesName = "Latitude Series" _
        And Not Common.Windows(0).SeriesName = "Windquest Series" _
        And Not Common.Windows(0).SeriesName = "Teutonic Series" _
        And Not Common.Windows(0).SeriesName = "Forgent Series" Then Exit Sub

        Dim blnIsDevServer As Boolean
        ' The series name is kept here because the routing choice further down compares against it
        ' instead of reading the window again.
        Dim strSeriesName As String = Common.Windows(0).SeriesName
        blnIsDevServer = CSSharedFunctions.CC_IsUserOnDevServer(Common.Windows(0))

        ' Everything below needs a level named "Unit" at index 0; without one the sub leaves
        ' before creating the common level, so nothing is added to Common.
        If Common.Windows(0) Is Nothing OrElse Common.Windows(0).MultiLevelBOM.Count <= 0 OrElse Not Common.Windows(0).MultiLevelBOM.Item(0).Name = "Unit" Then Exit Sub
        Dim bomUnit As MultilevelBOM = Common.Windows(0).MultiLevelBOM.Item(0)

        ' The common level is created fresh on every call and collects the same instructions as
        ' the unit level, plus a few header lines that only it gets.
        Dim bomCommon As MultilevelBOM = New MultilevelBOM("Common Instructions", 1)
        bomCommon.Description = "Common Instructions"
        AddNewAssembyInstruction(bomCommon, "Assembly Description", "Common Instructions")
        AddNewAssembyInstruction(bomCommon, "Production Line", "Other Milenix Item")
        AddNewAssembyInstruction(bomCommon, "Container Type", Common.CategoryCode)
        AddNewAssembyInstruction(bomCommon, "Loose", "Order Loose")
        AddNewAssembyInstruction(bomCommon, "Mac-Pac Order Base Line Number", "N/A")
        ' The series check at the top has already exited for any other series, so among the shown
        ' series this test is true and the shipping schedule line is the one written.
        If Common.Windows(0).SeriesName = "Latitude Series" _
        Or Common.Windows(0).SeriesName = "Windquest Series" _
        Or Common.Windows(0).SeriesName = "Teutonic Series" _
        Or Common.Windows(0).SeriesName = "Forgent Series" Then
            AddNewAssembyInstruction(bomCommon, "1025M - Shipping Schedule", "Other Milenix Item")
        Else
            AddNewAssembyInstruction(bomCommon, "1016W - Shipping Label", "Other Milenix Item")
        End If
        ' The common level is attached to Common here, before most of its instructions exist;
        ' everything after this point still adds to the same bomCommon variable.
        Common.MultiLevelBOM.Add(bomCommon)
        '****************************
        '* Unit Instructions
        '****************************
        Dim bomInstruction3 As MultilevelBOMInstruction = New MultilevelBOMInstruction("1070M - Quality Assurance Schedule", "Other Milenix Item")
        ' Despite the banner, the QA schedule and QA unit type go onto the common level only, not
        ' onto the unit.
        bomCommon.Instructions.Add(bomInstruction3)

        ' The QA unit type is the series name, with the "Item Description" answer appended when
        ' the "Item" group and that question exist, e.g. "Teutonic Series - Mounting Bracket";
        ' otherwise it stays as the bare series name.
        Dim QAUnitType As String = Common.Windows(0).SeriesName
        If Not Common.Windows(0).QuestionGroups("Item") Is Nothing AndAlso Not Common.Windows(0).QuestionGroups("Item").Questions("Item Description") Is Nothing Then
            QAUnitType = QAUnitType & " - " & Common.Windows(0).QuestionGroups("Item").Questions("Item Description").CurrentStringValue
        End If
        Dim bomQA0 As MultilevelBOMInstruction = _
            New MultilevelBOMInstruction("QA Unit Type", QAUnitType)
        bomCommon.Instructions.Add(bomQA0)

        Dim bomProduct As MultilevelBOMInstruction = New MultilevelBOMInstruction("Product", "Other Milenix Item")
        bomUnit.Instructions.Add(bomProduct)
        Dim bomWorkCenter As MultilevelBOMInstruction = New MultilevelBOMInstruction("Work Center", "Custom Items")
        bomUnit.Instructions.Add(bomWorkCenter)

        Dim bomSeries As MultilevelBOMInstruction = New MultilevelBOMInstruction("Series", Common.Windows(0).SeriesName.ToString())
        bomUnit.Instructions.Add(bomSeries)
        AddNewAssembyInstruction(bomUnit, "Product Sequence", "Other Milenix Item")
        AddNewAssembyInstruction(bomUnit, "Manawa Master Scheduling Note", "N/A")

        ' Window questions are copied in group order and then question order. A question whose
        ' display name repeats produces a second instruction with the same name rather than
        ' replacing the first.
        For Each QG As QuestionGroup In Common.Windows(0).QuestionGroups
            For Each Q As Question In QG.Questions
                ' Groups other than "Internal Use" only contribute visible questions. A question
                ' with a chosen answer uses that answer's display name; otherwise its type decides
                ' whether the string or the float value is written.
                If Not QG.BackendName = "Internal Use" Then
                    If Not Q.CurrentAnswer Is Nothing And Q.Visible Then
                        Dim questionQ As String = Q.DisplayName
                        Dim bomIns As MultilevelBOMInstruction = _
                            New MultilevelBOMInstruction(Q.DisplayName, Q.CurrentAnswer.DisplayName)
                        bomUnit.Instructions.Add(bomIns)
                        bomCommon.Instructions.Add(bomIns)
                    ElseIf Q.Visible And Q.QuestionType = WeltaRia.QuestionTypes.STRING Then
                        Dim questionQ As String = Q.DisplayName
                        Dim bomIns As MultilevelBOMInstruction = _
                            New MultilevelBOMInstruction(Q.DisplayName, Q.CurrentStringValue)
                        bomUnit.Instructions.Add(bomIns)
                        bomCommon.Instructions.Add(bomIns)
                    ElseIf Q.Visible And Q.QuestionType = WeltaRia.QuestionTypes.NUMERICD Then
                        Dim questionQ As String = Q.DisplayName
                        Dim bomIns As MultilevelBOMInstruction = _
                            New MultilevelBOMInstruction(Q.DisplayName, Q.CurrentFloatValue)
                        bomUnit.Instructions.Add(bomIns)
                        bomCommon.Instructions.Add(bomIns)

                        'add fractional inch representation
                        If IsNumeric(Q.CurrentFloatValue) And Not Q.DisplayName.Contains("(Days)") Then
                            ' 0.015625 is 1/64 and is passed as the step to the fraction
                            ' converter; the appended """" adds a single double-quote character as
                            ' the inch mark, and the instruction name gains " (Fractional
                            ' Inches)".
                            Dim strFractional As String = TormeVex.GeneralMath.ConvertDecimalToFraction(Q.CurrentFloatValue, 0.015625, 0) & """"
                            Dim bomInsFractional As MultilevelBOMInstruction = _
                                New MultilevelBOMInstruction(Q.DisplayName & " (Fractional Inches)", strFractional)
                            bomUnit.Instructions.Add(bomInsFractional)
                            bomCommon.Instructions.Add(bomInsFractional)
                        End If
                    End If
                ElseIf QG.BackendName = "Internal Use" Then
                    'MOVE THESE DOWN TO THE UNIT
                    If Not Q.CurrentAnswer Is Nothing Then
                        Dim questionQ As String = Q.DisplayName
                        Dim bomIns As MultilevelBOMInstruction = _
                            New MultilevelBOMInstruction(Q.DisplayName, Q.CurrentAnswer.DisplayName)
                        bomUnit.Instructions.Add(bomIns)
                        bomCommon.Instructions.Add(bomIns)
                    ElseIf Q.QuestionType = WeltaRia.QuestionTypes.STRING Then
                        Dim questionQ As String = Q.DisplayName
                        ' Empty internal strings are skipped, so blank hidden fields do not create
                        ' instructions.
                        If Not Q.CurrentStringValue = "" Then
                            Dim bomIns As MultilevelBOMInstruction = _
                                New MultilevelBOMInstruction(Q.DisplayName, Q.CurrentStringValue)
                            bomUnit.Instructions.Add(bomIns)
                            bomCommon.Instructions.Add(bomIns)
                        End If
                    ElseIf Q.QuestionType = WeltaRia.QuestionTypes.NUMERICD Then
                        Dim questionQ As String = Q.DisplayName
                        Dim bomIns As MultilevelBOMInstruction = _
                            New MultilevelBOMInstruction(Q.DisplayName, Q.CurrentFloatValue)
                        bomUnit.Instructions.Add(bomIns)
                        bomCommon.Instructions.Add(bomIns)

                        'add fractional inch representation
                        If IsNumeric(Q.CurrentFloatValue) Then
                            Dim strFractional As String = TormeVex.GeneralMath.ConvertDecimalToFraction(Q.CurrentFloatValue, 0.015625, 0) & """"
                            Dim bomInsFractional As MultilevelBOMInstruction = _
                                New MultilevelBOMInstruction(Q.DisplayName & " (Fractional Inches)", strFractional)
                            bomUnit.Instructions.Add(bomInsFractional)
                            bomCommon.Instructions.Add(bomInsFractional)
                        End If
                    End If
                End If
            Next
        Next

        ' From sub-units, only "Internal Use" groups are read; their visible questions in other
        ' groups are not copied. The branches follow the same rules as the internal branch above.
        For Each S As WeltaRia.AWindow In Common.Windows(0).SubUnits
            For Each QG As QuestionGroup In S.QuestionGroups
                For Each Q As Question In QG.Questions
                    If QG.BackendName = "Internal Use" Then
                        If Not Q.CurrentAnswer Is Nothing Then
                            Dim questionQ As String = Q.DisplayName
                            Dim bomIns As MultilevelBOMInstruction = _
                                New MultilevelBOMInstruction(Q.DisplayName, Q.CurrentAnswer.DisplayName)
                            bomUnit.Instructions.Add(bomIns)
                            bomCommon.Instructions.Add(bomIns)
                        ElseIf Q.QuestionType = WeltaRia.QuestionTypes.STRING Then
                            Dim questionQ As String = Q.DisplayName
                            If Not Q.CurrentStringValue = "" Then
                                Dim bomIns As MultilevelBOMInstruction = _
                                    New MultilevelBOMInstruction(Q.DisplayName, Q.CurrentStringValue)
                                bomUnit.Instructions.Add(bomIns)
                                bomCommon.Instructions.Add(bomIns)
                            End If
                        ElseIf Q.QuestionType = WeltaRia.QuestionTypes.NUMERICD Then
                            Dim questionQ As String = Q.DisplayName
                            Dim bomIns As MultilevelBOMInstruction = _
                                New MultilevelBOMInstruction(Q.DisplayName, Q.CurrentFloatValue)
                            bomUnit.Instructions.Add(bomIns)
                            bomCommon.Instructions.Add(bomIns)

                            'add fractional inch representation
                            If IsNumeric(Q.CurrentFloatValue) Then
                                Dim strFractional As String = TormeVex.GeneralMath.ConvertDecimalToFraction(Q.CurrentFloatValue, 0.015625, 0) & """"
                                Dim bomInsFractional As MultilevelBOMInstruction = _
                                    New MultilevelBOMInstruction(Q.DisplayName & " (Fractional Inches)", strFractional)
                                bomUnit.Instructions.Add(bomInsFractional)
                                bomCommon.Instructions.Add(bomInsFractional)
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'generate label instruction
        Dim strgLabelText As String = Common.CommentRoomField.ToString
        ' The placeholder "None Assigned" and an empty comment both mean no label, so the label
        ' instruction is written only for real text.
        If Not strgLabelText = "None Assigned" And Not strgLabelText = "" Then
            Dim bomLabel As MultilevelBOMInstruction = _
                New MultilevelBOMInstruction("Label", strgLabelText)
            bomUnit.Instructions.Add(bomLabel)
            bomCommon.Instructions.Add(bomLabel)
        End If

        ' Wrapping questions follow the visible-question rules, but any numeric value gets a
        ' fractional line, including names containing "(Days)".
        For Each QG As QuestionGroup In Common.WrappingQuestionGroups
            For Each Q As Question In QG.Questions
                If Not Q.CurrentAnswer Is Nothing And Q.Visible Then
                    Dim questionQ As String = Q.DisplayName
                    Dim bomIns As MultilevelBOMInstruction = _
                        New MultilevelBOMInstruction(Q.DisplayName, Q.CurrentAnswer.DisplayName)
                    bomUnit.Instructions.Add(bomIns)
                    bomCommon.Instructions.Add(bomIns)
                ElseIf Q.Visible And Q.QuestionType = WeltaRia.QuestionTypes.STRING Then
                    Dim questionQ As String = Q.DisplayName
                    Dim bomIns As MultilevelBOMInstruction = _
                        New MultilevelBOMInstruction(Q.DisplayName, Q.CurrentStringValue)
                    bomUnit.Instructions.Add(bomIns)
                    bomCommon.Instructions.Add(bomIns)
                ElseIf Q.Visible And Q.QuestionType = WeltaRia.QuestionTypes.NUMERICD Then
                    Dim questionQ As String = Q.DisplayName
                    Dim bomIns As MultilevelBOMInstruction = _
                        New MultilevelBOMInstruction(Q.DisplayName, Q.CurrentFloatValue)
                    bomUnit.Instructions.Add(bomIns)
                    bomCommon.Instructions.Add(bomIns)

                    'add fractional inch representation
                    If IsNumeric(Q.CurrentFloatValue) Then
                        Dim strFractional As String = TormeVex.GeneralMath.ConvertDecimalToFraction(Q.CurrentFloatValue, 0.015625, 0) & """"
                        Dim bomInsFractional As MultilevelBOMInstruction = _
                            New MultilevelBOMInstruction(Q.DisplayName & " (Fractional Inches)", strFractional)
                        bomUnit.Instructions.Add(bomInsFractional)
                        bomCommon.Instructions.Add(bomInsFractional)
                    End If
                End If
            Next
        Next

        Dim unitLeadTime As Single = 0.0F
        ' The lead time stays 0 when the "Item" group or its "Item Lead Time (Days)" question is
        ' missing.
        If Not Common.Windows(0).QuestionGroups("Item") Is Nothing AndAlso Not Common.Windows(0).QuestionGroups("Item").Questions("Item Lead Time (Days)") Is Nothing Then
            unitLeadTime = Common.Windows(0).QuestionGroups("Item").Questions("Item Lead Time (Days)").CurrentFloatValue
        End If

        '*******************************************************************
        '* Setting up routings for other milenix item cat code PAINT LONG LEAD
        '*******************************************************************
        Dim OrderRoutings As ArrayList = bomUnit.Routing

        'need to determine if this unit is going to be loose or mounted and route to the right shop to make sure that work cell does not conflict
        If Not strSeriesName = "Teutonic Series" And Not strSeriesName = "Forgent Series" Then
            ' Teutonic and Forgent items go to the "Manawa Loose 2" route and every other accepted
            ' series goes to "Manawa Loose Sub Assemblies"; the numbers are passed to the helper
            ' as given.
            CSSharedFunctions.BOM_AddRouteCodes(OrderRoutings, "Manawa Loose Sub Assemblies", 68, 0, 0)
        Else
            CSSharedFunctions.BOM_AddRouteCodes(OrderRoutings, "Manawa Loose 2", 182, 0, 0)
        End If

        ' The paint route depends on the unit instruction built from a question named "Paint
        ' Shop-Color". It is added only when that instruction exists, is non-empty and is not
        ' "None", so a question with that name must be answered before this line runs.
        If Not bomUnit.Instructions.Item("Paint Shop-Color") Is Nothing AndAlso bomUnit.Instructions("Paint Shop-Color").Value.Length > 0 AndAlso Not bomUnit.Instructions.Item("Paint Shop-Color").Value = "None" Then
            CSSharedFunctions.BOM_AddRouteCodes(OrderRoutings, "Manawa Paint Shop", 8, 0, 0)
        End If

        'ALL OF THE CODE ABOVE SHOULD WORK HERE AS THE WORK STATIONS LOOP THROUGH THE LEVELS AND NOT THE SUB-ASSEMBLIES
        Dim argsRouting(3) As Object
        ' Slots 0 and 1 stay fixed for every call, while slot 2 is set once per BOM level and slot
        ' 3 once per workstation.
        argsRouting(0) = Common
        argsRouting(1) = Common.Windows(0)

        ' The library routine is run by name once for every level of the window's BOM and every
        ' workstation in the routing list. For example, two levels and two route codes give four
        ' calls.
        For Each tmpMultiLevelBom As MultilevelBOM In Common.Windows(0).MultiLevelBOM
            argsRouting(2) = tmpMultiLevelBom
            For Each wkstn As TormeVex.Scheduling.Workstation In OrderRoutings
                argsRouting(3) = wkstn.Description
                ' The routine is looked up by the class and function names given as strings, so
                ' renaming that routine breaks this call without any compile error.
                MyBase.LibraryObject.RunPKLibraryClassFunction( _
                        WeltaRia.VSALibrary.vsaClientObject.EstimateBOM, _
                        "BillOfMaterials_Routings_AssemblyInstructions", _
                        "AddLeadTimeRoutingInstructionsToAssemblies", _
                        argsRouting)
            Next
        Next

        '****************************
        '* Work Order and Instructions
        '****************************
        AddNewAssembyInstruction(bomCommon, "Work Order Type", "Other Milenix Item")
        ' The work order type is added to the common level just before the work order descriptions
        ' are written, and this call comes last in the sub, after all instructions and routings
        ' exist.
        WorkOrderDescriptions(Common, Common)

    End Sub

#End Region

End Class
