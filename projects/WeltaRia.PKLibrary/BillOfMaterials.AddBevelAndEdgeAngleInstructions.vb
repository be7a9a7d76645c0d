' Builds bill-of-materials nodes for an order item, reading the first window in Common.Windows and
' its first multilevel BOM, and writing instructions, parts and routings into them or into
' Common.MultiLevelBOM. Question answers are copied in as instructions keyed by each question's
' display name, and later steps read them back by those names (for example "Part Number", "Profile
' Number" or "Part Lead Time (Days)"). So a renamed question silently changes what later lookups
' find. LinealBulkBOM turns a vinyl "Unit" into a loose-component-parts assembly with one part,
' routing and lead times. TestItemBOM builds either a wood part or an extrusion part from the
' copied answers. ReverseBangPartNumber only appends a flag node.
Option Strict Off

Imports System.Data.SqlClient
Imports TormeVex
Imports ZALDETIA.ClassLibrary
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.AdsTCPData
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia
Imports TormeVex.Scheduling

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region " BOM "

#Region " Helper Functions "

    ''' <summary>
    ''' Packs two bevel values into four instructions, in this order: "Bevel 1", "Bevel 2", then
    ''' "Edge Angle 1" and "Edge Angle 2". Each edge angle is computed from its own bevel by
    ''' BOM_ConvertBevelToAngle. CStr formats each Single with the current culture, so 45.5 becomes
    ''' "45.5" under a culture that uses a period as the decimal separator.
    ''' </summary>
    Private Function AddBevelAndEdgeAngleInstructions(ByVal sBevel1 As Single, ByVal sBevel2 As Single) As CommonLibrary.MultilevelBomInstructionList

        Dim miList As New MultilevelBomInstructionList
        'Adding additional properties for the bevels with the angles and such.  This
        'information is used within the extrusions cut process (namely with the ShopFloor View.)
        miList.Add(New CommonLibrary.MultilevelBomInstruction("Bevel 1", CStr(sBevel1)))
        miList.Add(New CommonLibrary.MultilevelBomInstruction("Bevel 2", CStr(sBevel2)))
        ' Each edge angle depends only on its matching bevel, so the two pairs can be changed
        ' independently.
        miList.Add(New CommonLibrary.MultilevelBomInstruction("Edge Angle 1", CStr(CSSharedFunctions.BOM_ConvertBevelToAngle(sBevel1))))
        miList.Add(New CommonLibrary.MultilevelBomInstruction("Edge Angle 2", CStr(CSSharedFunctions.BOM_ConvertBevelToAngle(sBevel2))))
        Return miList
    End Function

#End Region

#Region " BOMs "

    ''' <summary>
    ''' Does nothing unless the first window is vinyl, exists, has at least one BOM node and that
    ''' node is named "Unit". Only then is the unit BOM extended with the loose-parts assembly,
    ''' common instructions, routings and lead times.
    ''' </summary>
    Private Sub LinealBulkBOM(ByVal Common As VSACommon)
        If Not CSSharedFunctions.CC_IsVinyl(Common.Windows(0)) Then
            Return
        End If

        If Not Common.Windows(0) Is Nothing Then
            If Common.Windows(0).MultiLevelBOM.Count > 0 Then
                ' Any other top-level node name leaves the BOM untouched, so none of the nodes
                ' below are created.
                If Common.Windows(0).MultiLevelBOM(0).Name = "Unit" Then
                    Dim miMultiLevelBOM As MultilevelBom = Common.Windows(0).MultiLevelBOM(0)

                    ' The loose-parts assembly is nested under the unit node, while the
                    ' common-instructions node built next goes to the top level of
                    ' Common.MultiLevelBOM instead.
                    Dim miLooseComponentPartsMLB As CommonLibrary.MultilevelBom = New CommonLibrary.MultilevelBom("Loose Component Parts", 1)
                    miLooseComponentPartsMLB.Description = "Component Parts"
                    miMultiLevelBOM.Add(miLooseComponentPartsMLB)

                    Dim miMLBOM_CommonInstructions As CommonLibrary.MultilevelBom = New CommonLibrary.MultilevelBom("Common Instructions", 1)
                    miMLBOM_CommonInstructions.Description = "Common Instructions"
                    AddNewAssembyInstruction(miMLBOM_CommonInstructions, "Assembly Description", "Common Instructions")
                    AddNewAssembyInstruction(miMLBOM_CommonInstructions, "Production Line", "Loose Components Parts")
                    AddNewAssembyInstruction(miMLBOM_CommonInstructions, "Mac-Pac Order Base Line Number", "N/A")
                    AddNewAssembyInstruction(miMLBOM_CommonInstructions, "Container Type", Common.CategoryCode)
                    AddNewAssembyInstruction(miMLBOM_CommonInstructions, "Loose", "Order Loose")
                    ' Picks the shipping document by series. Latitude and Windquest get the 1025M
                    ' shipping schedule, and every other series gets the 1016W shipping label.
                    If Common.Windows(0).SeriesName = "Latitude Series" Or Common.Windows(0).SeriesName = "Windquest Series" Then
                        AddNewAssembyInstruction(miMLBOM_CommonInstructions, "1025M - Shipping Schedule", "Loose Components Parts")
                    Else
                        AddNewAssembyInstruction(miMLBOM_CommonInstructions, "1016W - Shipping Label", "Loose Components Parts")
                    End If
                    Common.MultiLevelBOM.Add(miMLBOM_CommonInstructions)

                    ' These three unit instructions are written before the question answers, so
                    ' they are also among those later copied onto the loose-parts assembly.
                    AddNewAssembyInstruction(miMultiLevelBOM, "Work Center", "Loose Component Parts")
                    AddNewAssembyInstruction(miMultiLevelBOM, "Series", Common.Windows(0).SeriesName.ToString)
                    AddNewAssembyInstruction(miMultiLevelBOM, "Product Sequence", "Shipping")

                    ' Questions in groups other than "Internal Use" are added only when visible.
                    ' An answered question contributes its answer's display name. An unanswered
                    ' string question contributes its text, even when empty. A float question
                    ' contributes its decimal value and usually a fractional form.
                    For Each oQuestionGroup As QuestionGroup In Common.Windows(0).QuestionGroups
                        For Each oQuestion As Question In oQuestionGroup.Questions
                            If oQuestionGroup.BackendName <> "Internal Use" Then
                                ' In VB, Not binds tighter than And, so this reads as "has an
                                ' answer and is visible"; both sides are evaluated because And
                                ' does not short-circuit.
                                If Not oQuestion.CurrentAnswer Is Nothing And oQuestion.Visible Then
                                    AddNewAssembyInstruction(miMultiLevelBOM, oQuestion.DisplayName, oQuestion.CurrentAnswer.DisplayName)
                                ElseIf oQuestion.Visible And oQuestion.QuestionType = QuestionTypes.String Then
                                    AddNewAssembyInstruction(miMultiLevelBOM, oQuestion.DisplayName, oQuestion.CurrentStringValue)
                                ElseIf oQuestion.Visible And oQuestion.QuestionType = QuestionTypes.FloatNumber Then
                                    AddNewAssembyInstruction(miMultiLevelBOM, oQuestion.DisplayName, CStr(oQuestion.CurrentFloatValue))
                                    ' Day counts are not lengths, so questions whose name contains
                                    ' "(Days)" get no fractional-inch copy.
                                    If IsNumeric(oQuestion.CurrentFloatValue) And Not oQuestion.DisplayName.Contains("(Days)") Then
                                        Dim sValue As String

                                        ' The step 0.015625 is 1/64, so the value is expressed to
                                        ' the nearest sixty-fourth of an inch and a single
                                        ' double-quote character is appended as the inch mark.
                                        sValue = GeneralMath.ConvertDecimalToFraction(oQuestion.CurrentFloatValue, 0.015625F) & """"
                                        AddNewAssembyInstruction(miMultiLevelBOM, oQuestion.DisplayName & " (Fractional Inches)", sValue)
                                    End If
                                End If
                            Else
                                ' 1/5/2005
                                ' Task #1078
                                ' Include the fractional inches for Internal Use Answers.
                                If oQuestionGroup.BackendName = "Internal Use" Then
                                    ' "Internal Use" questions are added whether or not they are
                                    ' visible. Unlike the visible-group branch, empty strings are
                                    ' skipped here and day counts still get a fractional form.
                                    If Not oQuestion.CurrentAnswer Is Nothing Then
                                        AddNewAssembyInstruction(miMultiLevelBOM, oQuestion.DisplayName, oQuestion.CurrentAnswer.DisplayName)
                                    ElseIf oQuestion.QuestionType = QuestionTypes.String Then
                                        Dim sTest As String
                                        sTest = oQuestion.DisplayName
                                        If oQuestion.CurrentStringValue <> "" Then
                                            AddNewAssembyInstruction(miMultiLevelBOM, oQuestion.DisplayName, oQuestion.CurrentStringValue)
                                        End If
                                    ElseIf oQuestion.QuestionType = QuestionTypes.FloatNumber Then
                                        AddNewAssembyInstruction(miMultiLevelBOM, oQuestion.DisplayName, CStr(oQuestion.CurrentFloatValue))
                                        If IsNumeric(oQuestion.CurrentFloatValue) Then
                                            Dim sValue As String
                                            sValue = GeneralMath.ConvertDecimalToFraction(oQuestion.CurrentFloatValue, 0.015625F) & """"
                                            AddNewAssembyInstruction(miMultiLevelBOM, oQuestion.DisplayName & " (Fractional Inches)", sValue)
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                    'Task #936
                    'Add in the CommentRoomField to the BOM to be printed out on the Billofmaterials
                    Dim CommentField As String = Common.CommentRoomField.ToString
                    ' The room comment becomes a "Label" instruction unless it is empty or the
                    ' placeholder "None Assigned".
                    If CommentField <> "None Assigned" And CommentField <> "" Then
                        AddNewAssembyInstruction(miMultiLevelBOM, "Label", CommentField)
                    End If

                    Dim miMultiLevelBOMInstruction As CommonLibrary.MultilevelBomInstruction
                    ' Gives the loose-parts assembly every instruction gathered on the unit, so
                    ' the "Part Description", "Part Number" and "Part Lead Time (Days)" lookups
                    ' below can find question answers there.
                    For Each miMultiLevelBOMInstruction In miMultiLevelBOM.Instructions
                        miLooseComponentPartsMLB.Instructions.Add(miMultiLevelBOMInstruction)
                    Next

                    ' The part defaults to ID "Custom". It takes the "Part Number" answer only
                    ' when that instruction exists and is non-empty, so a blank answer keeps
                    ' "Custom".
                    Dim miMLBP_LooseComponentPart As CommonLibrary.MultilevelBomPart = New CommonLibrary.MultilevelBomPart("Custom", 1)
                    If Not miLooseComponentPartsMLB.Instructions("Part Description") Is Nothing Then
                        miMLBP_LooseComponentPart.Description = miLooseComponentPartsMLB.Instructions("Part Description").Value
                    End If
                    If Not miLooseComponentPartsMLB.Instructions("Part Number") Is Nothing Then
                        If miLooseComponentPartsMLB.Instructions("Part Number").Value.Length > 0 Then
                            miMLBP_LooseComponentPart.ID = miLooseComponentPartsMLB.Instructions("Part Number").Value
                        End If
                    End If
                    AddNewPartInstruction(miMLBP_LooseComponentPart, "Quantity", "1")
                    AddNewPartInstruction(miMLBP_LooseComponentPart, "Part Type", "Loose Component Part")
                    miLooseComponentPartsMLB.Parts.Add(miMLBP_LooseComponentPart)

                    ' Adds the "Manawa Loose Sub Assemblies" workstation to the unit routing. For
                    ' each workstation in that routing, the library routine
                    ' AddLeadTimeRoutingInstructionsToAssemblies is then invoked by name. The
                    ' parameter array is reused, and only slot 3, the workstation description,
                    ' changes per iteration.
                    Dim oRoutingWorkstations As ArrayList = miMultiLevelBOM.Routing
                    Call CSSharedFunctions.BOM_AddRouteCodes(oRoutingWorkstations, "Manawa Loose Sub Assemblies", 68, 0, 0.0)

                    Dim oParams As Object() = {Common, Common.Windows(0), miMultiLevelBOM, Nothing}
                    For Each oWorkstation As Workstation In oRoutingWorkstations
                        oParams(3) = oWorkstation.Description
                        Me.LibraryObject.RunPKLibraryClassFunction(LibType.BillOfMaterial, "BillOfMaterials_Routings_AssemblyInstructions", "AddLeadTimeRoutingInstructionsToAssemblies", oParams)
                    Next
                    ' When both instructions are present and the part lead time is numeric, the
                    ' part's lead time replaces the workstation lead time. For example, "Part Lead
                    ' Time (Days)" = "10" sets "Leadtime Manawa Loose Sub Assemblies" to "10".
                    ' Otherwise the value left by the routing calls stands.
                    If Not miMultiLevelBOM.Instructions("Leadtime Manawa Loose Sub Assemblies") Is Nothing And Not miMultiLevelBOM.Instructions("Part Lead Time (Days)") Is Nothing Then
                        If IsNumeric(miMultiLevelBOM.Instructions("Part Lead Time (Days)").Value) Then
                            miMultiLevelBOM.Instructions("Leadtime Manawa Loose Sub Assemblies").Value = miMultiLevelBOM.Instructions("Part Lead Time (Days)").Value
                        End If
                    End If

                    ' Repeats the routing and lead-time steps for the loose-parts assembly itself,
                    ' using the "Manawa Loose" workstation.
                    Dim oRoutingWorkstationsOnPart As ArrayList = miLooseComponentPartsMLB.Routing
                    Call CSSharedFunctions.BOM_AddRouteCodes(oRoutingWorkstationsOnPart, "Manawa Loose", 62, 0, 0.0)

                    oParams(0) = Common
                    oParams(1) = Common.Windows(0)
                    ' Slot 2 must now point at the loose-parts assembly, or the lead-time routine
                    ' would write to the unit BOM a second time.
                    oParams(2) = miLooseComponentPartsMLB
                    For Each oWorkstation As Workstation In oRoutingWorkstationsOnPart
                        oParams(3) = oWorkstation.Description
                        Me.LibraryObject.RunPKLibraryClassFunction(LibType.BillOfMaterial, "BillOfMaterials_Routings_AssemblyInstructions", "AddLeadTimeRoutingInstructionsToAssemblies", oParams)
                    Next
                    ' Same override as for the unit, here for the "Leadtime Manawa Loose"
                    ' instruction on the loose-parts assembly.
                    If Not miLooseComponentPartsMLB.Instructions("Leadtime Manawa Loose") Is Nothing And Not miLooseComponentPartsMLB.Instructions("Part Lead Time (Days)") Is Nothing Then
                        If IsNumeric(miLooseComponentPartsMLB.Instructions("Part Lead Time (Days)").Value) Then
                            miLooseComponentPartsMLB.Instructions("Leadtime Manawa Loose").Value = miLooseComponentPartsMLB.Instructions("Part Lead Time (Days)").Value
                        End If
                    End If

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends a new top-level "Common Instructions" node carrying "Reverse Bang Part Number" =
    ''' "True". It does not look for or merge with an existing node of that name, so each call adds
    ''' another one.
    ''' </summary>
    Private Sub ReverseBangPartNumber(ByVal Common As VSACommon)
        '6/7/04
        'Added a bom call to the common bom instruction to allow the part number
        'to be reverse bang.
        Dim miMLBOM_CommonInstructions As CommonLibrary.MultilevelBom = New CommonLibrary.MultilevelBom("Common Instructions", 1)
        miMLBOM_CommonInstructions.Description = "Common Instructions"
        AddNewAssembyInstruction(miMLBOM_CommonInstructions, "Assembly Description", "Common Instructions")
        AddNewAssembyInstruction(miMLBOM_CommonInstructions, "Reverse Bang Part Number", "True")
        Common.MultiLevelBOM.Add(miMLBOM_CommonInstructions)
    End Sub

    ''' <summary>
    ''' Does nothing if there is no first window. Otherwise it copies visible question answers onto
    ''' the first BOM node, then builds a single test part from those answers and filters the part
    ''' list.
    ''' </summary>
    Private Sub TestItemBOM(ByVal Common As VSACommon)


        Dim oWindow As AWindow = Nothing
        If Not Common.Windows(0) Is Nothing Then
            oWindow = Common.Windows(0)
        End If

        If Not oWindow Is Nothing Then
            Dim miMultiLevelBOM As MultilevelBom = Common.Windows(0).MultiLevelBOM(0)

            'Add questions to the Assembly Instructions first
            For Each oQuestionGroup As QuestionGroup In Common.Windows(0).QuestionGroups
                ' Only VisibleQuestions are iterated, and "Internal Use" groups get no special
                ' treatment. Apart from that, answers, strings and floats follow the same rules as
                ' the visible-group branch in LinealBulkBOM, including the 1/64-inch fractional
                ' copy.
                For Each oQuestion As Question In oQuestionGroup.Questions.VisibleQuestions
                    If Not oQuestion.CurrentAnswer Is Nothing And oQuestion.Visible Then
                        AddNewAssembyInstruction(miMultiLevelBOM, oQuestion.DisplayName, oQuestion.CurrentAnswer.DisplayName)
                    ElseIf oQuestion.Visible And oQuestion.QuestionType = QuestionTypes.String Then
                        AddNewAssembyInstruction(miMultiLevelBOM, oQuestion.DisplayName, oQuestion.CurrentStringValue)
                    ElseIf oQuestion.Visible And oQuestion.QuestionType = QuestionTypes.FloatNumber Then
                        AddNewAssembyInstruction(miMultiLevelBOM, oQuestion.DisplayName, CStr(oQuestion.CurrentFloatValue))
                        If IsNumeric(oQuestion.CurrentFloatValue) And Not oQuestion.DisplayName.Contains("(Days)") Then
                            Dim sValue As String

                            sValue = GeneralMath.ConvertDecimalToFraction(oQuestion.CurrentFloatValue, 0.015625F) & """"
                            AddNewAssembyInstruction(miMultiLevelBOM, oQuestion.DisplayName & " (Fractional Inches)", sValue)
                        End If
                    End If
                Next
            Next

            ' Both checks run, but wood is tested first, so an item that satisfies both is built
            ' as a wood part.
            Dim bIsTestExtrusionPart As Boolean = CSSharedFunctions.CC_IsTestExtrusionPart(oWindow)
            Dim bIsTestWoodPart As Boolean = CSSharedFunctions.CC_IsTestWoodPart(oWindow)

            'Test Items have two potential op Nested Unit.  One is Test Extrusions and the other is a Test Wood Part
            If bIsTestWoodPart = True Then
                ' These reads depend on the question loop above having created instructions with
                ' exactly these display names.
                Dim sProfile As String = GetInstructionValues(miMultiLevelBOM.Instructions("Profile Number"))
                Dim sPartType As String = GetInstructionValues(miMultiLevelBOM.Instructions("Part Type"))
                Dim sSpecies As String = GetInstructionValues(miMultiLevelBOM.Instructions("Species"))
                Dim sLength As String = GetInstructionValues(miMultiLevelBOM.Instructions("Part Length"))
                Dim sWidth As String = GetInstructionValues(miMultiLevelBOM.Instructions("Profile Width"))
                Dim sProcess As String = GetInstructionValues(miMultiLevelBOM.Instructions("Manufacturing Process"))

                ' The profile is both the part ID and the start of the description. For example,
                ' profile "P100" with part type "Stile" gives description "P100-Stile".
                Dim miMLBomPart As CommonLibrary.MultilevelBomPart = New CommonLibrary.MultilevelBomPart(sProfile, 1)
                miMLBomPart.Description = sProfile & "-" & sPartType
                AddNewPartInstruction(miMLBomPart, "Part Type", sPartType)
                AddNewPartInstruction(miMLBomPart, "Profile", sProfile)
                AddNewPartInstruction(miMLBomPart, "Interior Species", sSpecies)
                ' The one "Species" answer is used for both the interior and the exterior species.
                AddNewPartInstruction(miMLBomPart, "Exterior Species", sSpecies)
                AddNewPartInstruction(miMLBomPart, "Cut Length", sLength)
                AddNewPartInstruction(miMLBomPart, "Part Class", "Wood Part")
                AddNewPartInstruction(miMLBomPart, "Manufacturing Process", sProcess)
                AddNewPartInstruction(miMLBomPart, "Part Width", sWidth)
                miMultiLevelBOM.Parts.Add(miMLBomPart)

                ' Cutstock lumber assemblies are added only after the wood part is already in the
                ' unit's part list.
                AddFinishedCutstockLumberAssembliesAndParts(Common, oWindow, miMultiLevelBOM)
            ElseIf bIsTestExtrusionPart = True Then
                Dim sProfile As String = GetInstructionValues(miMultiLevelBOM.Instructions("Profile Number"))
                Dim sColor As String = GetInstructionValues(miMultiLevelBOM.Instructions("Color"))
                Dim sFinishType As String = GetInstructionValues(miMultiLevelBOM.Instructions("Finish Type"))
                Dim sLength As String = GetInstructionValues(miMultiLevelBOM.Instructions("Part Length"))

                Dim miMLBomPart As CommonLibrary.MultilevelBomPart = New CommonLibrary.MultilevelBomPart(sProfile, 1)
                ' For example, profile "P100" with colour "White" gives description
                ' "P100-Extrusion White". Orientation is always "Horizontal" for test extrusions.
                miMLBomPart.Description = sProfile & "-Extrusion " & sColor
                AddNewPartInstruction(miMLBomPart, "Profile", sProfile)
                AddNewPartInstruction(miMLBomPart, "Color", sColor)
                AddNewPartInstruction(miMLBomPart, "Finish Type", sFinishType)
                AddNewPartInstruction(miMLBomPart, "Cut Length", sLength)
                AddNewPartInstruction(miMLBomPart, "Part Class", "Aluminum Extrusion")
                AddNewPartInstruction(miMLBomPart, "Part Orientation", "Horizontal")
                miMultiLevelBOM.Parts.Add(miMLBomPart)
                ' Receives a new, empty part list rather than any existing one.
                Call AddExtrudedAluminumPartInstructions_ColorFinishType(oWindow, miMultiLevelBOM, miMLBomPart, New MultiLevelBOMPartList)
            End If
            ' Runs whichever branch was taken, including when the item is neither a wood nor an
            ' extrusion test part, and always after any parts above have been added.
            Call FilterMultiLevelBOMPartList(miMultiLevelBOM.Parts)
        End If
    End Sub

#End Region

#End Region

End Class
