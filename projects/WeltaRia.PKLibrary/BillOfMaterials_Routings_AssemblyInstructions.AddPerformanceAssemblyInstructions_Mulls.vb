' Builds the performance-rating instructions on a bill-of-materials assembly and routes
' special-order parts to purchase-description routines. The two Add methods follow the same flow.
' They skip screen-only units, create each missing instruction from a question's answer, and pass
' every instruction that matches a question name to OverridePerformaceInstructionValues. Last,
' they append a combined "+positive/-negative" DP rating instruction. The override step runs after
' each instruction exists and before the DP values are read, so overridden values feed the
' combined rating. AddPurchaseOrderDescriptionInstruction walks window assemblies, one level of
' their sub-assemblies and common-level assemblies, and sends each special-order part to a vinyl
' or non-vinyl handler.
Imports System
Imports System.Array
Imports System.Data.OleDb
Imports System.Math
Imports System.DateTime
Imports System.Globalization.DateTimeFormatInfo
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic

Imports WeltaRia
Imports ZALDETIA.UiLibrary
Imports ZALDETIA.DataLibrary
Imports ZALDETIA.DrawingsLibrary
Imports TormeVex

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions : Inherits VSAPKLibrary

#Region " New Orders "

#Region " Performance Assembly Instructions "

    ''' <summary>
    ''' Mull variant: candidate instructions come from the questions of the mull's selected option,
    ''' and the mull itself is handed to the override step so its own "*" questions can replace
    ''' values.
    ''' </summary>
    Private Sub AddPerformanceAssemblyInstructions_Mulls(ByVal oWindow As AWindow, ByVal oMull As Mull, ByVal oAssembly As MultilevelBom)
        'This can be moved to PK_Common and shared with other companies by passing the commonConstants
        Dim AssemblyType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        ' Contains is a substring test, so any unit type whose text includes "Screen Only" leaves
        ' the assembly without performance instructions or a combined rating.
        If AssemblyType.Contains("Screen Only") = True Then Exit Sub
        Dim isDev As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(oWindow)
        ' Decides whether the metric-named questions below become instructions at all; the
        ' non-metric questions ignore this flag.
        Dim IsMetricDP As Boolean = CSSharedFunctions.CC_IsMetricDP(oWindow)

        'performance instructions to add to ALL traces
        Dim InstructionDPRatingsString As String = ""
        ' Both sides are filled only after the loop, so they reflect values after any overrides.
        Dim instructionDPRating_Positive As String = ""
        Dim instructionDPRating_Negative As String = ""

        ' Each question's backend name doubles as the instruction name, which ties questions,
        ' instructions and "*" override questions together.
        For Each oquestion As ExtensibleMullQuestion In oMull.QuestionsForSelectedOption
            ' An instruction that already exists under this name is kept as is; only its value may
            ' change in the override step below.
            If oAssembly.Instructions.Item(oquestion.BackendName) Is Nothing Then
                ' The value starts as the answer text; for CommonVariableListFloat questions it is
                ' replaced by the numeric value on the next lines.
                Dim mBomInstruction As New MultilevelBomInstruction(oquestion.BackendName, oquestion.CurrentStringValue)
                If oquestion.QuestionType = QuestionTypes.CommonVariableListFloat Then
                    mBomInstruction.Value = oquestion.CurrentFloatValue
                End If
                Select Case oquestion.BackendName
                    ' Metric-named questions become instructions only when metric DP is on, and
                    ' then even with a blank answer.
                    Case "Current Calculated Positive DP Rating (metric)", "Current Calculated Negative DP Rating (metric)", "AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)", _
                     "AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)", "AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)", "Water Penetration Resistance Pressure (metric)", _
                    "Canadian Air Infiltration/Exfiltration"
                        If IsMetricDP = True Then
                            Dim instructionvalue As String = oquestion.CurrentStringValue
                            ' A blank metric answer is shown as "N/A" instead of an empty value; a
                            ' non-empty answer keeps whatever value was set above, float included.
                            If instructionvalue.Length = 0 Then
                                instructionvalue = "N/A"
                                mBomInstruction.Value = instructionvalue
                            End If
                            oAssembly.Instructions.Add(mBomInstruction)
                        End If
                    Case Else
                        ' Every other question is added only when lookup table "219" returns
                        ' exactly "True" for its backend name; the default "-" or any other text
                        ' skips it.
                        Dim AddInstruction As String = CommonConstants.PK_LookupAttribute(oWindow, "219", "PerfomanceNFRCInfo", oquestion.BackendName, "-")
                        If AddInstruction = "True" Then
                            oAssembly.Instructions.Add(mBomInstruction)
                        End If
                End Select
            End If

            ' Checked again after the add step, so this also covers instructions that existed
            ' before this call, not just ones created in this pass.
            If oAssembly.Instructions.Item(oquestion.BackendName) IsNot Nothing Then
                Dim instruction As MultilevelBomInstruction = oAssembly.Instructions.Item(oquestion.BackendName)
                ' Override may replace the value in place; the instruction object stays in the
                ' collection.
                OverridePerformaceInstructionValues(oWindow.ParentCommon, oWindow, oMull, oAssembly, instruction)
            End If
        Next

        ' Reads the non-metric DP names, which come through the lookup-table path or from earlier
        ' code, not the metric names added above.
        instructionDPRating_Positive = GetInstructionValueFromAssemblyInstruction("Current Calculated Positive DP Rating", oAssembly)
        instructionDPRating_Negative = GetInstructionValueFromAssemblyInstruction("Current Calculated Negative DP Rating", oAssembly)

        ' Example: positive "50" and negative "40" give "+50/-40"; if either side is "" or "0" the
        ' combined string stays empty.
        If instructionDPRating_Positive <> "" And instructionDPRating_Positive <> "0" And instructionDPRating_Negative <> "" And instructionDPRating_Negative <> "0" Then
            InstructionDPRatingsString = "+" & instructionDPRating_Positive & "/-" & instructionDPRating_Negative
        End If

        ' The combined instruction is added on every call that gets past the screen-only check,
        ' with an empty value when the ratings are incomplete.
        Dim CombinedInstruction As New MultilevelBomInstruction("Current Calculated Combined DP Rating", InstructionDPRatingsString)
        oAssembly.Instructions.Add(CombinedInstruction)
    End Sub

    ''' <summary>
    ''' Window variant: same steps as the mull variant, but questions come from the given
    ''' performance question group.
    ''' </summary>
    Private Sub AddPerformanceAssemblyInstructions(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPerformanceQuestionGroup As QuestionGroup)
        'This can be moved to PK_Common and shared with other companies by passing the commonConstants
        Dim AssemblyType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        ' Same screen-only exit as the mull variant, so screen-only units get no performance
        ' instructions here either.
        If AssemblyType.Contains("Screen Only") = True Then Exit Sub
        Dim isDev As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(oWindow)
        Dim IsMetricDP As Boolean = CSSharedFunctions.CC_IsMetricDP(oWindow)

        'performance instructions to add to ALL traces
        Dim InstructionDPRatingsString As String = ""
        Dim instructionDPRating_Positive As String = ""
        Dim instructionDPRating_Negative As String = ""

        ' The group's questions supply both the new instructions and, through their backend names,
        ' the override lookup.
        For Each oquestion As Question In oPerformanceQuestionGroup.Questions
            ' An existing instruction is left in place; a backend name repeated in the group is
            ' added only once.
            If oAssembly.Instructions.Item(oquestion.BackendName) Is Nothing Then
                Dim mBomInstruction As New MultilevelBomInstruction(oquestion.BackendName, oquestion.CurrentStringValue)
                If oquestion.QuestionType = QuestionTypes.CommonVariableListFloat Then
                    mBomInstruction.Value = oquestion.CurrentFloatValue
                End If
                Select Case oquestion.BackendName
                    ' These metric names are added only when metric DP is on, with "N/A" in place
                    ' of a blank answer.
                    Case "Current Calculated Positive DP Rating (metric)", "Current Calculated Negative DP Rating (metric)", "AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)", _
                     "AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)", "AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)", "Water Penetration Resistance Pressure (metric)", _
                     "Canadian Air Infiltration/Exfiltration"
                        If IsMetricDP = True Then
                            Dim instructionvalue As String = oquestion.CurrentStringValue
                            If instructionvalue.Length = 0 Then
                                instructionvalue = "N/A"
                                mBomInstruction.Value = instructionvalue
                            End If
                            oAssembly.Instructions.Add(mBomInstruction)
                        End If
                    Case Else
                        ' Inclusion is driven entirely by lookup table "219"; only the exact text
                        ' "True" adds the instruction.
                        Dim AddInstruction As String = CommonConstants.PK_LookupAttribute(oWindow, "219", "PerfomanceNFRCInfo", oquestion.BackendName, "-")
                        If AddInstruction = "True" Then
                            oAssembly.Instructions.Add(mBomInstruction)
                        End If
                End Select
            End If

            ' Overrides apply to any instruction with this question's name, whether created here
            ' or earlier.
            If oAssembly.Instructions.Item(oquestion.BackendName) IsNot Nothing Then
                Dim instruction As MultilevelBomInstruction = oAssembly.Instructions.Item(oquestion.BackendName)
                ' Nothing is passed for the mull, so the override step never takes its mull branch
                ' and reads window or wrapping questions instead.
                OverridePerformaceInstructionValues(oWindow.ParentCommon, oWindow, Nothing, oAssembly, instruction)
            End If
        Next

        instructionDPRating_Positive = GetInstructionValueFromAssemblyInstruction("Current Calculated Positive DP Rating", oAssembly)
        instructionDPRating_Negative = GetInstructionValueFromAssemblyInstruction("Current Calculated Negative DP Rating", oAssembly)

        ' Same rule as the mull variant: both ratings must be non-empty and not "0" to form the
        ' combined text.
        If instructionDPRating_Positive <> "" And instructionDPRating_Positive <> "0" And instructionDPRating_Negative <> "" And instructionDPRating_Negative <> "0" Then
            InstructionDPRatingsString = "+" & instructionDPRating_Positive & "/-" & instructionDPRating_Negative
        End If

        ' Added even when empty, so a later step reading "Current Calculated Combined DP Rating"
        ' finds the instruction on this path.
        Dim CombinedInstruction As New MultilevelBomInstruction("Current Calculated Combined DP Rating", InstructionDPRatingsString)
        oAssembly.Instructions.Add(CombinedInstruction)
    End Sub

    ''' <summary>
    ''' Looks for a question named after the instruction plus " *" and, if it holds a usable answer,
    ''' copies that answer into the instruction's value. If none is found, the instruction keeps its
    ''' value from the add step.
    ''' </summary>
    Private Sub OverridePerformaceInstructionValues(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oMull As Mull, ByVal oAssembly As MultilevelBom, ByVal oInstruction As MultilevelBomInstruction)
        'This code provides overrides for the performance instructions on the BOM.....
        Select Case oInstruction.Name
            ' This instruction name never goes through any override branch.
            Case "Manually Enter Rating Info."
                'This value will be what it is coming into the assembly from the UnitTool it may be the exact value or it may have an * with another value associated with it
                'so if a user is manually entering the rating info then show it as it is...
            Case Else
                'look at it as I bring the whole assembly here we we have it and go from there... 
                If oMull IsNot Nothing AndAlso oAssembly.Name.StartsWith("Mull") = True Then
                    ' Example: instruction "Air Infiltration" looks up mull question "Air
                    ' Infiltration *". This branch applies only when a mull was passed and the
                    ' assembly name starts with "Mull".
                    Dim PerformanceExtMullQuestion As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption(oInstruction.Name & " *")
                    If PerformanceExtMullQuestion IsNot Nothing Then
                        ' Question types not listed here never override.
                        Select Case PerformanceExtMullQuestion.QuestionType
                            Case QuestionTypes.AutoFillList
                                ' Blank or "N/A" text counts as no answer, so the value from the
                                ' add step stays.
                                If PerformanceExtMullQuestion.CurrentStringValue.Length > 0 AndAlso PerformanceExtMullQuestion.CurrentStringValue <> "N/A" Then
                                    oInstruction.Value = PerformanceExtMullQuestion.CurrentStringValue
                                    ' Returning at once stops the sub here; nothing later in the
                                    ' method runs after a successful override.
                                    Exit Sub
                                End If

                            Case QuestionTypes.CommonVariableListFloat, QuestionTypes.Float
                                ' Only a positive number overrides; 0 or a negative value leaves
                                ' the instruction unchanged.
                                If PerformanceExtMullQuestion.CurrentFloatValue > 0 Then
                                    oInstruction.Value = PerformanceExtMullQuestion.CurrentFloatValue
                                    Exit Sub
                                End If

                            Case QuestionTypes.MultipleChoice
                                ' A missing answer or one displayed as "N/A" leaves the
                                ' instruction unchanged.
                                If PerformanceExtMullQuestion.CurrentAnswer IsNot Nothing AndAlso PerformanceExtMullQuestion.CurrentAnswer.DisplayName <> "N/A" Then
                                    Select Case PerformanceExtMullQuestion.BackendName
                                        ' Air infiltration maps its three answers differently from
                                        ' every other multiple-choice question.
                                        Case "Air Infiltration *"
                                            Select Case PerformanceExtMullQuestion.CurrentAnswer.DisplayName
                                                ' "Certification Value" sets nothing, so the value
                                                ' from the add step stays.
                                                Case "Certification Value"
                                                ' The pass wording itself, "Pass <= 0.30", becomes
                                                ' the instruction value.
                                                Case "Pass <= 0.30"
                                                    oInstruction.Value = PerformanceExtMullQuestion.CurrentAnswer.DisplayName
                                                    Exit Sub
                                                ' Writes a single space rather than an empty string.
                                                Case "Fail or No Value"
                                                    oInstruction.Value = " "
                                                    Exit Sub
                                            End Select
                                        Case Else
                                            ' Any other multiple-choice question copies the chosen
                                            ' answer's display name as is.
                                            oInstruction.Value = PerformanceExtMullQuestion.CurrentAnswer.DisplayName
                                            Exit Sub
                                    End Select
                                End If
                        End Select
                    End If

                ElseIf CSSharedFunctions.BOM_CheckIfCommonLevelAssembly(oWindow.ParentCommon, oAssembly) = True Then
                    ' Common-level assemblies take their "*" questions from the parent wrapping's
                    ' "Overall Performance" group instead of the window.
                    Dim PerformanceQuestion As Question = oWindow.ParentWrapping.QuestionGroups("Overall Performance").Questions(oInstruction.Name & " *")
                    If PerformanceQuestion IsNot Nothing Then
                        Select Case PerformanceQuestion.QuestionType
                            Case QuestionTypes.AutoFillList
                                ' Same rule as the mull branch: the text must be non-empty and not
                                ' "N/A".
                                If PerformanceQuestion.CurrentStringValue.Length > 0 AndAlso PerformanceQuestion.CurrentStringValue <> "N/A" Then
                                    oInstruction.Value = PerformanceQuestion.CurrentStringValue
                                    Exit Sub
                                End If

                            Case QuestionTypes.CommonVariableListFloat, QuestionTypes.Float
                                ' Same positive-only rule as the mull branch.
                                If PerformanceQuestion.CurrentFloatValue > 0 Then
                                    oInstruction.Value = PerformanceQuestion.CurrentFloatValue
                                    Exit Sub
                                End If

                            Case QuestionTypes.MultipleChoice
                                ' The multiple-choice mapping here matches the mull branch answer
                                ' for answer.
                                If PerformanceQuestion.CurrentAnswer IsNot Nothing AndAlso PerformanceQuestion.CurrentAnswer.DisplayName <> "N/A" Then
                                    Select Case PerformanceQuestion.BackendName
                                        Case "Air Infiltration *"
                                            Select Case PerformanceQuestion.CurrentAnswer.DisplayName
                                                Case "Certification Value"
                                                Case "Pass <= 0.30"
                                                    oInstruction.Value = PerformanceQuestion.CurrentAnswer.DisplayName
                                                    Exit Sub
                                                Case "Fail or No Value"
                                                    oInstruction.Value = " "
                                                    Exit Sub
                                            End Select
                                        Case Else
                                            oInstruction.Value = PerformanceQuestion.CurrentAnswer.DisplayName
                                            Exit Sub
                                    End Select
                                End If
                        End Select
                    End If

                ElseIf CSSharedFunctions.BOM_CheckIfCommonLevelAssembly(oWindow.ParentCommon, oAssembly) = True Then
                Else
                    ' All other assemblies read the "*" question from the window's own
                    ' "Performance" group; a missing question means no override.
                    Dim PerformanceQuestion As Question = oWindow.QuestionGroups("Performance").Questions(oInstruction.Name & " *")
                    If PerformanceQuestion IsNot Nothing Then
                        Select Case PerformanceQuestion.QuestionType
                            Case QuestionTypes.AutoFillList
                                ' A blank or "N/A" answer keeps the value from the add step.
                                If PerformanceQuestion.CurrentStringValue.Length > 0 AndAlso PerformanceQuestion.CurrentStringValue <> "N/A" Then
                                    oInstruction.Value = PerformanceQuestion.CurrentStringValue
                                    Exit Sub
                                End If

                            Case QuestionTypes.CommonVariableListFloat, QuestionTypes.Float
                                ' Zero or negative values never override here either.
                                If PerformanceQuestion.CurrentFloatValue > 0 Then
                                    oInstruction.Value = PerformanceQuestion.CurrentFloatValue
                                    Exit Sub
                                End If

                            Case QuestionTypes.MultipleChoice
                                ' Same multiple-choice mapping as the branches above.
                                If PerformanceQuestion.CurrentAnswer IsNot Nothing AndAlso PerformanceQuestion.CurrentAnswer.DisplayName <> "N/A" Then
                                    Select Case PerformanceQuestion.BackendName
                                        Case "Air Infiltration *"
                                            Select Case PerformanceQuestion.CurrentAnswer.DisplayName
                                                Case "Certification Value"
                                                ' Only the pass and fail answers of "Air
                                                ' Infiltration *" set a value; "Certification Value"
                                                ' leaves it unchanged.
                                                Case "Pass <= 0.30"
                                                    oInstruction.Value = PerformanceQuestion.CurrentAnswer.DisplayName
                                                    Exit Sub
                                                Case "Fail or No Value"
                                                    oInstruction.Value = " "
                                                    Exit Sub
                                            End Select
                                        Case Else
                                            oInstruction.Value = PerformanceQuestion.CurrentAnswer.DisplayName
                                            Exit Sub
                                    End Select
                                End If
                        End Select
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Reads the vinyl flag once, from the first window, and uses it to pick one description
    ''' routine for every special-order part in the order.
    ''' </summary>
    Private Sub AddPurchaseOrderDescriptionInstruction(ByVal Common As VSACommon)
        'PK-158
        'This may only be true for vinyl 
        Dim IsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(Common.Windows.Item(0))

        'First Task: loop through the windows and assemblies and choose all parts marked special order
        'Second Task: find the description for the special order part in the datafile
        'Third Task: "title" the description instruction created with the parent assembly part number plus the part number and desc for the special order part
        For Each oWindow As AWindow In Common.Windows
            ' First pass: top-level assemblies of every window, passed with their own window.
            For Each oAssembly As MultilevelBom In oWindow.MultiLevelBOM
                ' Only parts flagged SpecialOrder are handed on; all other parts are skipped.
                For Each SpecialOrderBomPart As MultilevelBomPart In oAssembly.Parts
                    If SpecialOrderBomPart.SpecialOrder = True Then
                        ' The two handlers are mutually exclusive per part, chosen only by the
                        ' vinyl flag.
                        If IsVinyl = False Then
                            AddPurchaseDescriptionInstructionFromDataTableToSpecialOrderPart(Common, oWindow, oAssembly, SpecialOrderBomPart)
                        ElseIf IsVinyl = True Then
                            AddPurchaseDescriptionInstructionToSpecialOrderPart_Vinyl(Common, oWindow, oAssembly, SpecialOrderBomPart)
                        End If

                    End If
                Next

                ' Enumerating an assembly yields its direct sub-assemblies; only this one level
                ' below the top is searched.
                For Each SuBAssembly As MultilevelBom In oAssembly
                    For Each SpecialOrderBomPart As MultilevelBomPart In SuBAssembly.Parts
                        If SpecialOrderBomPart.SpecialOrder = True Then
                            If IsVinyl = False Then
                                ' The sub-assembly, not its parent, is passed as the assembly that
                                ' owns the part.
                                AddPurchaseDescriptionInstructionFromDataTableToSpecialOrderPart(Common, oWindow, SuBAssembly, SpecialOrderBomPart)
                            ElseIf IsVinyl = True Then
                                AddPurchaseDescriptionInstructionToSpecialOrderPart_Vinyl(Common, oWindow, SuBAssembly, SpecialOrderBomPart)
                            End If
                        End If
                    Next
                Next
            Next
        Next

        ' Common-level assemblies belong to no single window, so the first window is passed as the
        ' window context.
        For Each Common_level_Assembly As MultilevelBom In Common.MultiLevelBOM
            For Each SpecialOrderBomPart As MultilevelBomPart In Common_level_Assembly.Parts
                If SpecialOrderBomPart.SpecialOrder = True Then
                    If IsVinyl = False Then
                        AddPurchaseDescriptionInstructionFromDataTableToSpecialOrderPart(Common, Common.Windows.Item(0), Common_level_Assembly, SpecialOrderBomPart)
                    ElseIf IsVinyl = True Then
                        AddPurchaseDescriptionInstructionToSpecialOrderPart_Vinyl(Common, Common.Windows.Item(0), Common_level_Assembly, SpecialOrderBomPart)
                    End If
                End If
            Next
        Next
    End Sub

#End Region

#End Region

End Class
