' Builds a "Special Order Paint/Stain" multilevel bill of materials from the finish answers on the
' first window. It reads the "Species-Finish-Color" question group and adds special-order stain or
' paint parts. Each part carries instruction records naming the question and its answer. The same
' instruction objects are also added to the bill's own instruction list. The bill is added to
' Common.MultiLevelBOM only if at least one part was created.
Imports ZALDETIA.CSharedLibrary
Imports TormeVex
Imports ZALDETIA.UserClassLibrary
Imports WeltaRia.PKLibrary.PK_200.ZALDETIA_User
Imports System.Math
Imports WeltaRia.PKLibrary.PK


Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Common is typed Object, so Windows, QuestionGroups and MultiLevelBOM are resolved late, at
    ''' run time. Only Common.Windows(0) is read, so the caller must supply at least one window.
    ''' </summary>
    Private Sub AddSpecialOrderFinishParts(ByVal Common As Object)

        ' Each later check compares these answers with "", treating an empty string as no answer.
        ' Only ExteriorColor is compared with "Yes", and that value gates the paint section.
        Dim ExteriorColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating", True)
        ' These four questions come in Finish/Color pairs for two extension-jamb variants. The
        ' gate and the stain test use only the Finish answers (MullionColor and MullionColor3).
        ' The Color answers are preferred as the text of the stain instruction.
        Dim MullionColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb Finish", True)
        Dim MullionColor2 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb Color", True)
        Dim MullionColor3 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Finish", True)
        Dim MullionColor4 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Color", True)

        ' These stay "" unless the loop below finds a matching visible question with a non-Nothing
        ' value. The stain section uses "" to skip the custom instruction.
        Dim CustomMullionColor As String = ""
        Dim CustomMullionColorDN As String = ""

        ' Every match overwrites the previous one. If several custom jamb questions are visible
        ' and answered, the last one in the group's order is the one used.
        For Each QG As QuestionGroup In Common.Windows(0).QuestionGroups
            If QG.BackendName = "Species-Finish-Color" Then
                For Each Q As Question In QG.Questions.VisibleQuestions
                    ' Any of the four custom jamb questions qualifies. An empty-string answer
                    ' still passes the IsNot Nothing test and would set CustomMullionColor back to
                    ' "".
                    If (Q.BackendName = "Custom Extension Jamb Color" Or Q.BackEndName = "Custom Extension Jamb Finish" Or Q.BackEndName = "Custom Extension Jamb & Head and/or Seat Board Color" Or Q.BackendName = "Custom Extension Jamb & Head and/or Seat Board Finish") AndAlso (Q.CurrentStringValue IsNot Nothing And Q.Visible = True) Then
                        CustomMullionColor = Q.CurrentStringValue
                        CustomMullionColorDN = Q.DisplayName
                    End If
                Next
            End If
        Next

        ' Outer gate: either exterior coating is "Yes" or a jamb finish is something other than ""
        ' or "Unfinished". A value such as "Primed" passes here but fails the stain test below.
        ' The bill can therefore end up with no parts, and the count check at the end then drops
        ' it.
        If (ExteriorColor = "Yes") Or (MullionColor <> "" And MullionColor <> "Unfinished") Or (MullionColor3 <> "" And MullionColor3 <> "Unfinished") Then
            ' The bill is created before any part is known. It is attached at the end, so adding
            ' parts to it in any order below is harmless.
            Dim SpecialOrderFinishMultiLevelBOM As New MultilevelBom("Special Order Paint/Stain", 1)

            'Windows With Stain
            If CheckIfStockWoodParts(Common) Then
                ' A jamb finish counts as stain unless it is "", "Unfinished", "Primed" or
                ' contains "Painted", and Contains is case-sensitive. For example, "Natural Stain"
                ' gets a stain part, while "Painted White" does not.
                If (MullionColor <> "" And MullionColor <> "Unfinished" And MullionColor <> "Primed" And Not MullionColor.Contains("Painted")) Or (MullionColor3 <> "" And MullionColor3 <> "Unfinished" And MullionColor3 <> "Primed" And Not MullionColor3.Contains("Painted")) Then
                    'Ext Jamb Color
                    Dim StainDN As String = ""
                    Dim StainFinish As String = ""
                    ' Priority runs Extension Jamb Color, then the combined-jamb Color, then the
                    ' two Finish answers. For example, with MullionColor2 = "Oak" and MullionColor
                    ' = "Stained", the instruction becomes ("Extension Jamb Color", "Oak"). The
                    ' test above guarantees that MullionColor or MullionColor3 is non-empty, so
                    ' StainDN is never left "".
                    If MullionColor2 <> "" Then
                        StainDN = "Extension Jamb Color"
                        StainFinish = MullionColor2
                    ElseIf MullionColor4 <> "" Then
                        StainDN = "Extension Jamb & Head and/or Seat Board Color"
                        StainFinish = MullionColor4
                    ElseIf MullionColor <> "" Then
                        StainDN = "Extension Jamb Finish"
                        StainFinish = MullionColor
                    ElseIf MullionColor3 <> "" Then
                        StainDN = "Extension Jamb & Head and/or Seat Board Finish"
                        StainFinish = MullionColor3
                    End If
                    ' Only one stain part is made, however many jamb answers exist. Its single
                    ' instruction records which answer was chosen.
                    Dim StainPart As New MultilevelBomPart("Stain", 1)
                    StainPart.Description = "Custom color stain purchased from various suppliers"
                    StainPart.SpecialOrder = True
                    SpecialOrderFinishMultiLevelBOM.Parts.Add(StainPart)
                    ' The same instruction object is added to both the part and the bill, so any
                    ' later change to it shows in both lists.
                    Dim stainInstruction As New MultilevelBomInstruction(StainDN, StainFinish)
                    StainPart.Instructions.Add(stainInstruction)
                    SpecialOrderFinishMultiLevelBOM.Instructions.Add(stainInstruction)

                    ' The custom instruction is labelled with the display name of the question the
                    ' loop matched, not with a fixed name.
                    If CustomMullionColor <> "" Then
                        Dim custominstruction As New MultilevelBomInstruction(CustomMullionColorDN, CustomMullionColor)
                        StainPart.Instructions.Add(custominstruction)
                        SpecialOrderFinishMultiLevelBOM.Instructions.Add(custominstruction)
                    End If
                End If
            End If

            'Windows With Paint
            If ExteriorColor = "Yes" Then

                ' The variable names and question names are crossed. CustomFrameColor holds the
                ' "Sash" answer and CustomSashColor holds the "Frame" answer. The instruction
                ' labels below follow the question that was read, not the variable name.
                Dim FrameColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Color", True)
                Dim CustomFrameColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Sash Color", True)
                Dim CustomSashColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Frame Color", True)
                Dim CustomDivLiteBarColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Divided Lite Bar Color", True)
                Dim CustomCasingsColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Casing/Accessories Color", True)



                ' A single overall coating colour produces exactly one paint part. In that case
                ' the four per-component answers are not consulted at all.
                If FrameColor <> "" Then
                    Dim PaintPart As New MultilevelBomPart("Paint", 1)
                    PaintPart.Description = "Custom color paint purchased from various suppliers"
                    PaintPart.SpecialOrder = True
                    SpecialOrderFinishMultiLevelBOM.Parts.Add(PaintPart)
                    Dim Instruction As New MultilevelBomInstruction("Exterior Coating Color", FrameColor)
                    PaintPart.Instructions.Add(Instruction)
                    SpecialOrderFinishMultiLevelBOM.Instructions.Add(Instruction)

                    ' Any colour whose text contains "Custom" adds a second instruction taken from
                    ' the "Custom Exterior Color" question. If the group or question lookup gives
                    ' Nothing, that instruction is still added with an empty value.
                    If FrameColor.Contains("Custom") Then
                        Dim custId As String = ""
                        Dim customDN As String = "Custom Exterior Color"
                        Dim grpId As String = "Species-Finish-Color"
                        Dim grp As QuestionGroup = Common.Windows(0).QuestionGroups(grpId)
                        If grp IsNot Nothing Then
                            Dim q As Question = grp.Questions(customDN)
                            If q IsNot Nothing Then
                                custId = q.CurrentStringValue
                            End If
                        End If
                        Dim custInstruction As New MultilevelBomInstruction(customDN, custId)
                        PaintPart.Instructions.Add(custInstruction)
                        SpecialOrderFinishMultiLevelBOM.Instructions.Add(custInstruction)
                    End If

                Else
                    ' This collects the colours that have already received a paint part. It lets
                    ' matching component colours share one part instead of buying the same paint
                    ' twice.
                    Dim tempFrameColour = ""

                    ' "None" and "" both mean no paint for this component. The first component
                    ' checked is never skipped, because the collected text is still empty.
                    If CustomFrameColor <> "" And CustomFrameColor <> "None" Then
                        Dim PaintPart As New MultilevelBomPart("Paint", 1)
                        PaintPart.Description = "Custom color paint purchased from various suppliers"
                        PaintPart.SpecialOrder = True
                        SpecialOrderFinishMultiLevelBOM.Parts.Add(PaintPart)
                        Dim Instruction As New MultilevelBomInstruction("Exterior Coating Sash Color", CustomFrameColor)
                        PaintPart.Instructions.Add(Instruction)
                        SpecialOrderFinishMultiLevelBOM.Instructions.Add(Instruction)

                        ' This repeats the custom-colour lookup from the overall-colour branch, so
                        ' a custom component colour gets its own pair of instructions.
                        If CustomFrameColor.Contains("Custom") Then
                            Dim custId As String = ""
                            Dim customDN As String = "Custom Exterior Color"
                            Dim grpId As String = "Species-Finish-Color"
                            Dim grp As QuestionGroup = Common.Windows(0).QuestionGroups(grpId)
                            If grp IsNot Nothing Then
                                Dim q As Question = grp.Questions(customDN)
                                If q IsNot Nothing Then
                                    custId = q.CurrentStringValue
                                End If
                            End If
                            Dim custInstruction As New MultilevelBomInstruction(customDN, custId)
                            PaintPart.Instructions.Add(custInstruction)
                            SpecialOrderFinishMultiLevelBOM.Instructions.Add(custInstruction)
                        End If

                        ' Each colour is appended between "|" marks, for example "Red" then
                        ' "Blue" gives "|Red||Blue|". Later Contains checks run against this
                        ' joined text.
                        tempFrameColour &= "|" & CustomFrameColor & "|"

                    End If

                    ' Contains is a test on the joined string of colours already given a
                    ' part, each wrapped in "|" marks, so a colour is skipped only when it
                    ' matches an earlier accepted one. For example, with "Red" already added,
                    ' "Red" is skipped, but with "Dark Red" added, "Red" still gets a part.
                    If CustomSashColor <> "" And CustomSashColor <> "None" And Not tempFrameColour.Contains("|" & CustomSashColor & "|") Then
                        ' Reached only when the frame answer differs from the sash answer. For
                        ' example, sash "Black" with frame "Black" adds no second part.
                        Dim PaintPart As New MultilevelBomPart("Paint", 1)
                        PaintPart.Description = "Custom color paint purchased from various suppliers"
                        PaintPart.SpecialOrder = True
                        SpecialOrderFinishMultiLevelBOM.Parts.Add(PaintPart)
                        Dim Instruction As New MultilevelBomInstruction("Exterior Coating Frame Color", CustomSashColor)
                        PaintPart.Instructions.Add(Instruction)
                        SpecialOrderFinishMultiLevelBOM.Instructions.Add(Instruction)

                        If CustomSashColor.Contains("Custom") Then
                            Dim custId As String = ""
                            Dim customDN As String = "Custom Exterior Color"
                            Dim grpId As String = "Species-Finish-Color"
                            Dim grp As QuestionGroup = Common.Windows(0).QuestionGroups(grpId)
                            If grp IsNot Nothing Then
                                Dim q As Question = grp.Questions(customDN)
                                If q IsNot Nothing Then
                                    custId = q.CurrentStringValue
                                End If
                            End If
                            Dim custInstruction As New MultilevelBomInstruction(customDN, custId)
                            PaintPart.Instructions.Add(custInstruction)
                            SpecialOrderFinishMultiLevelBOM.Instructions.Add(custInstruction)
                        End If

                        ' Appending here lets the bar and casing checks below skip a colour equal
                        ' to the frame colour too.
                        tempFrameColour &= "|" & CustomSashColor & "|"

                    End If

                    ' For example, sash "Black", frame "Black" and bar "White" give two paint
                    ' parts, one "Black" and one "White".
                    If CustomDivLiteBarColor <> "" And CustomDivLiteBarColor <> "None" And Not tempFrameColour.Contains("|" & CustomDivLiteBarColor & "|") Then
                        Dim PaintPart As New MultilevelBomPart("Paint", 1)
                        PaintPart.Description = "Custom color paint purchased from various suppliers"
                        PaintPart.SpecialOrder = True
                        SpecialOrderFinishMultiLevelBOM.Parts.Add(PaintPart)
                        Dim Instruction As New MultilevelBomInstruction("Exterior Coating Divided Lite Bar Color", CustomDivLiteBarColor)
                        PaintPart.Instructions.Add(Instruction)
                        SpecialOrderFinishMultiLevelBOM.Instructions.Add(Instruction)

                        If CustomDivLiteBarColor.Contains("Custom") Then
                            Dim custId As String = ""
                            Dim customDN As String = "Custom Exterior Color"
                            Dim grpId As String = "Species-Finish-Color"
                            Dim grp As QuestionGroup = Common.Windows(0).QuestionGroups(grpId)
                            If grp IsNot Nothing Then
                                Dim q As Question = grp.Questions(customDN)
                                If q IsNot Nothing Then
                                    custId = q.CurrentStringValue
                                End If
                            End If
                            Dim custInstruction As New MultilevelBomInstruction(customDN, custId)
                            PaintPart.Instructions.Add(custInstruction)
                            SpecialOrderFinishMultiLevelBOM.Instructions.Add(custInstruction)
                        End If

                        tempFrameColour &= "|" & CustomDivLiteBarColor & "|"

                    End If

                    ' Casings are checked last, against every colour collected from the sash,
                    ' frame and bar answers.
                    If CustomCasingsColor <> "" And CustomCasingsColor <> "None" And Not tempFrameColour.Contains("|" & CustomCasingsColor & "|") Then
                        Dim PaintPart As New MultilevelBomPart("Paint", 1)
                        PaintPart.Description = "Custom color paint purchased from various suppliers"
                        PaintPart.SpecialOrder = True
                        SpecialOrderFinishMultiLevelBOM.Parts.Add(PaintPart)
                        Dim Instruction As New MultilevelBomInstruction("Exterior Coating Casing/Accessories Color", CustomCasingsColor)
                        PaintPart.Instructions.Add(Instruction)
                        SpecialOrderFinishMultiLevelBOM.Instructions.Add(Instruction)

                        If CustomCasingsColor.Contains("Custom") Then
                            Dim custId As String = ""
                            Dim customDN As String = "Custom Exterior Color"
                            Dim grpId As String = "Species-Finish-Color"
                            Dim grp As QuestionGroup = Common.Windows(0).QuestionGroups(grpId)
                            If grp IsNot Nothing Then
                                Dim q As Question = grp.Questions(customDN)
                                If q IsNot Nothing Then
                                    custId = q.CurrentStringValue
                                End If
                            End If
                            Dim custInstruction As New MultilevelBomInstruction(customDN, custId)
                            PaintPart.Instructions.Add(custInstruction)
                            SpecialOrderFinishMultiLevelBOM.Instructions.Add(custInstruction)
                        End If

                        tempFrameColour &= "|" & CustomCasingsColor & "|"

                    End If
                End If
            End If

            ' For example, exterior coating "Yes" with no colour answered, or a jamb finish of
            ' "Primed", leaves the bill without parts. In that case nothing is added to
            ' Common.MultiLevelBOM.
            If SpecialOrderFinishMultiLevelBOM.Parts.Count > 0 Then
                Common.MultiLevelBOM.Add(SpecialOrderFinishMultiLevelBOM)
            End If
        End If

    End Sub

End Class
