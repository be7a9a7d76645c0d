' Fills every multilevel BOM guide of a wrapping order with assembly instructions. It visits each
' guide once and appends name/value instructions from several sources in a fixed order: the
' wrapping question groups, the first window's Species-Finish-Color group, each sub-mull unit's
' Internal Use group, per-unit note summaries, jamb depth figures, and finally part-level loose
' flags. Most answers are routed by testing the question's lookup value for attribute "219" for
' substrings such as "Wrapping", "Ext Wrapping", "Int Wrapping" or "BB", paired with the guide's
' name. The first entry of common.Windows supplies the sub-mull group, the vinyl test and the
' Casing-Jambs-Trim values, so it must exist. Some passes check the guide for an instruction of
' the same name before adding; others append without checking.
Imports WeltaRia.VSACommon
Imports TormeVex
Imports WeltaRia
Imports PKSharedFunctions.DoorBOMTableTypes
Imports System.Collections.Generic
Imports WeltaRia.VSAWrapping


Partial Public Class BillOfMaterials_Wrapping : Inherits VSAPKLibrary

#Region "Other Code"
    ''' <summary>
    ''' Guides are handled one at a time, and the window-wide sources are re-read for each guide, so
    ''' the same value can land in several guides. An empty MultiLevelBOM leaves nothing to do.
    ''' </summary>
    Public Sub AddWrappingAssemblyInstructions(ByVal common As AVSACommon)

        ' Computed once for all guides; its WIDs list is treated as the order's units, numbered
        ' from 1 in the note summaries further down.
        Dim smg As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(common.Windows(0))
        For i = 0 To common.MultiLevelBOM.Count - 1
            Dim instguide As MultilevelBom = common.MultiLevelBOM(i)
            Dim instguidename As String = instguide.Name
            ' Set only by the checks just below and consulted only when Species-Finish-Color
            ' answers are routed to an interior or extension jamb guide.
            Dim hasexteriorjamb As Boolean = False


            ' An interior casing guide counts as having extension jambs if any part description
            ' contains "Extension Jamb"; a guide whose name contains "Extension Jambs" counts
            ' without looking at its parts.
            If instguidename = "Interior Casing/Accessories" Then
                For Each part As MultilevelBomPart In instguide.Parts
                    If part.Description.Contains("Extension Jamb") Then
                        hasexteriorjamb = True
                        Exit For
                    End If
                Next
            ElseIf instguidename.Contains("Extension Jambs") Then
                hasexteriorjamb = True
            End If

            'Add window instructions for Wrapping
            For Each qg As QuestionGroup In common.WrappingQuestionGroups
                Select Case qg.Name
                    ' Empty case: questions in this group add nothing to any guide.
                    Case "Overall Performance"
                    ' Dimension questions go to every guide regardless of its name, each as a
                    ' decimal entry plus a second entry converted at 1/64 inch resolution with a
                    ' trailing inch mark; zero or negative values and hidden questions are
                    ' skipped.
                    Case "Overall Dimensions"
                        For Each ques As Question In qg.Questions
                            If ques.CurrentFloatValue > 0 And ques.Visible = True Then
                                Dim mbi As MultilevelBomInstruction
                                Dim convertedMeasurement As String
                                Dim mbi2 As MultilevelBomInstruction
                                Dim quesdisplayname As String = ques.DisplayName
                                ' The decimal entry holds the float's default ToString form, not a
                                ' rounded value.
                                mbi = New MultilevelBomInstruction(quesdisplayname, ques.CurrentFloatValue.ToString)
                                instguide.Instructions.Add(mbi)
                                If IsNumeric(ques.CurrentFloatValue) = True Then
                                    convertedMeasurement = GeneralMath.ConvertDecimalToFraction(ques.CurrentFloatValue, 0.015625F) & """"
                                    mbi2 = New MultilevelBomInstruction(quesdisplayname & " (Fractional Inches)", convertedMeasurement)
                                    instguide.Instructions.Add(mbi2)
                                End If
                            End If
                        Next
                    ' For all other groups an answered, visible question is routed by its
                    ' attribute "219" lookup. Each branch pairs a substring with specific guide
                    ' names, so at most one branch adds it.
                    Case Else
                        For Each ques As Question In qg.Questions
                            Dim mbi As MultilevelBomInstruction
                            If (ques.CurrentAnswer IsNot Nothing) And ques.Visible = True Then
                                Dim quesblueprint As String
                                Dim quesdisplayname As String = ques.DisplayName
                                mbi = New MultilevelBomInstruction(quesdisplayname, ques.CurrentAnswer.DisplayName)
                                ' The lookup is made against the first window, keyed by the
                                ' question's display name.
                                quesblueprint = PK_LookupAttribute(common.Windows(0), "219", quesdisplayname) 'BOM_Sort

                                ' Because "Ext Wrapping" and "Int Wrapping" both contain
                                ' "Wrapping", any wrapping question qualifies for the parent
                                ' guide. The later branches only matter for the other guide names.
                                If quesblueprint.Contains("Wrapping") And instguidename = "Parent Window Assembly Instructions" Then
                                    instguide.Instructions.Add(mbi)
                                ElseIf quesblueprint.Contains("Ext Wrapping") And instguidename = "Exterior Casing/Accessories" Then
                                    instguide.Instructions.Add(mbi)
                                ElseIf quesblueprint.Contains("Int Wrapping") And (instguidename = "Interior Casing/Accessories" Or instguidename.Contains("Extension Jambs")) Then
                                    instguide.Instructions.Add(mbi)
                                ElseIf quesblueprint.Contains("BB") And instguidename = "Bow/Bay Accessories" Then
                                    instguide.Instructions.Add(mbi)
                                End If
                            ElseIf ques.QuestionType = 2 Then
                                If ques.Visible = True Then
                                    Dim quesdisplayname As String = ques.DisplayName
                                    mbi = New MultilevelBomInstruction(quesdisplayname, ques.CurrentStringValue)
                                    instguide.Instructions.Add(mbi)
                                End If
                            End If
                        Next
                End Select
            Next

            'Add question instructions from Species, Finish, Color
            For Each qg As QuestionGroup In common.Windows(0).QuestionGroups
                Dim instructionname As String
                If qg IsNot Nothing Then
                    instructionname = qg.Name
                    Select Case instructionname
                        Case "Species-Finish-Color"
                            For Each ques As Question In qg.Questions
                                If (ques.CurrentAnswer IsNot Nothing) And ques.Visible = True Then
                                    Dim bluedisplayname As String = ques.DisplayName
                                    Dim quesblueprint As String = PK_LookupAttribute(common.Windows(0), "219", bluedisplayname) 'BOM_Sort
                                    ' Unlike the pass above, the lookup must contain "Wrapping"
                                    ' before any routing, so a "BB"-only value adds nothing here.
                                    If quesblueprint.Contains("Wrapping") Then
                                        Dim mbi As MultilevelBomInstruction = New MultilevelBomInstruction(ques.DisplayName, ques.CurrentAnswer.DisplayName)
                                        If quesblueprint.Contains("Wrapping") And instguidename = "Parent Window Assembly Instructions" Then
                                            instguide.Instructions.Add(mbi)
                                        ElseIf quesblueprint.Contains("Ext Wrapping") And instguidename = "Exterior Casing/Accessories" Then
                                            instguide.Instructions.Add(mbi)
                                        ElseIf quesblueprint.Contains("Int Wrapping") And (instguidename = "Interior Casing/Accessories" Or instguidename.Contains("Extension Jambs")) Then
                                            ' For interior and extension jamb guides, the Interior
                                            ' Finish, Interior Color and Exterior Color answers
                                            ' are dropped when the guide was found to have
                                            ' extension jambs; every other routed answer is added.
                                            If Not (((bluedisplayname = "Interior Finish") Or (bluedisplayname = "Interior Color") Or (bluedisplayname = "Exterior Color")) And hasexteriorjamb) Then
                                                instguide.Instructions.Add(mbi)
                                            End If
                                        ElseIf quesblueprint.Contains("BB") And instguidename = "Bow/Bay Accessories" Then
                                            instguide.Instructions.Add(mbi)
                                        End If
                                    End If

                                    ' Runs for every guide, outside the routing above, whenever
                                    ' the first window is vinyl and the jamb species is answered.
                                    ' "Pine" becomes "Pine Solid", "Oak" becomes "Oak Solid", and
                                    ' any other species passes through unchanged.
                                    If CC_IsVinyl(common.Windows(0)) AndAlso bluedisplayname = "Extension Jamb Species" Then
                                        Dim species As String = ques.CurrentAnswer.DisplayName
                                        If ques.CurrentAnswer.DisplayName = "Pine" Or ques.CurrentAnswer.DisplayName = "Oak" Then
                                            species = species & " Solid"
                                        End If
                                        AddNewAssembyInstruction(instguide, "Extension Jamb Species Description", species)
                                    End If
                                End If
                            Next
                    End Select
                End If
            Next

            'Add instructions for wrapping from Internal Use
            For woInt As Integer = 0 To smg.WIDs.Count - 1
                For Each qg As QuestionGroup In smg.WIDs(woInt).QuestionGroups
                    If qg IsNot Nothing Then
                        Select Case qg.Name
                            Case "Internal Use"
                                'Add instructions for Final Assembly Instructions
                                For Each ques As Question In qg.Questions
                                    If (ques.CurrentAnswer IsNot Nothing) And ques.Visible = True Then
                                        Dim bluedisplayname As String = ques.DisplayName

                                        ' Here the lookup is made against the unit itself rather
                                        ' than the first window.
                                        Dim quesblueprint As String = PK_LookupAttribute(smg.WIDs(woInt), "219", bluedisplayname) 'BOM_Sort
                                        If quesblueprint.Contains("Wrapping") Then
                                            Dim mbstring As MultilevelBomInstruction = New MultilevelBomInstruction(ques.DisplayName, ques.CurrentAnswer.DisplayName)
                                            If quesblueprint.Contains("Wrapping") And instguidename = "Parent Window Assembly Instructions" Then
                                                ' The instructions indexer yields Nothing for an
                                                ' absent name, and this pass uses that as its
                                                ' duplicate guard.
                                                If instguide.Instructions(mbstring.Name) Is Nothing Then
                                                    instguide.Instructions.Add(mbstring)
                                                End If
                                            ElseIf quesblueprint.Contains("Ext Wrapping") And instguidename = "Exterior Casing/Accessories" Then
                                                If instguide.Instructions(mbstring.Name) Is Nothing Then
                                                    instguide.Instructions.Add(mbstring)
                                                End If
                                            ElseIf quesblueprint.Contains("Int Wrapping") And (instguidename = "Interior Casing/Accessories" Or instguidename.Contains("Extension Jambs")) Then
                                                If instguide.Instructions(mbstring.Name) Is Nothing Then
                                                    instguide.Instructions.Add(mbstring)
                                                End If
                                            ElseIf quesblueprint.Contains("BB") And instguidename = "Bow/Bay Accessories" Then
                                                If instguide.Instructions(mbstring.Name) Is Nothing Then
                                                    instguide.Instructions.Add(mbstring)
                                                End If
                                            End If
                                        End If
                                    ElseIf ques.QuestionType = 2 And ques.Visible = True And ques.CurrentStringValue <> "" Then
                                        Dim quesdisplayname As String = ques.DisplayName
                                        Dim quesblueprint As String = PK_LookupAttribute(smg.WIDs(woInt), "219", quesdisplayname) 'BOM_Sort
                                        If quesblueprint.Contains("Wrapping") Then
                                            ' If a filled Manufacturing Notes question sits beside
                                            ' a Purchasing Notes question that exists but is
                                            ' hidden, its text is also written under the
                                            ' Purchasing Notes label for non-vinyl windows. This
                                            ' copy ignores the guide name and does not go through
                                            ' the name check used below.
                                            If (quesdisplayname = "Manufacturing Notes (Applied to Each Selected Unit)" AndAlso
                                                qg.Questions("Purchasing Notes") IsNot Nothing AndAlso Not qg.Questions("Purchasing Notes").Visible) Then
                                                If Not CC_IsVinyl(common.Windows(0)) Then
                                                    AddNewAssembyInstruction(instguide, "Purchasing Notes (Applied to Each Selected Unit)", ques.CurrentStringValue)
                                                End If
                                            End If
                                            Dim mbstring As MultilevelBomInstruction = New MultilevelBomInstruction(ques.DisplayName, ques.CurrentStringValue)
                                            If quesblueprint.Contains("Wrapping") And instguidename = "Parent Window Assembly Instructions" Then
                                                If instguide.Instructions(mbstring.Name) Is Nothing Then
                                                    instguide.Instructions.Add(mbstring)
                                                End If
                                            ElseIf quesblueprint.Contains("Ext Wrapping") And instguidename = "Exterior Casing/Accessories" Then
                                                If instguide.Instructions(mbstring.Name) Is Nothing Then
                                                    instguide.Instructions.Add(mbstring)
                                                End If
                                            ElseIf quesblueprint.Contains("Int Wrapping") And (instguidename = "Interior Casing/Accessories" Or instguidename.Contains("Extension Jambs")) Then
                                                If instguide.Instructions(mbstring.Name) Is Nothing Then
                                                    instguide.Instructions.Add(mbstring)
                                                End If
                                            ElseIf quesblueprint.Contains("BB") And instguidename = "Bow/Bay Accessories" Then
                                                If instguide.Instructions(mbstring.Name) Is Nothing Then
                                                    instguide.Instructions.Add(mbstring)
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                        End Select
                    End If
                Next qg
            Next

            'Add CurrentStringValue for some questions to all unit instructions guide
            Dim accStringValue As String = ""
            Dim mullStringValue As String = ""
            Dim comboStringValue As String = ""
            Dim shipStringValue As String = ""
            ' Each unit with an Internal Use group adds a "/Unit n:text" segment for each
            ' non-empty visible note, where n is the 1-based unit position. For example, text "A"
            ' on unit 1 and "B" on unit 3 gives "/Unit 1:A/Unit 3:B". Skipped units leave gaps in
            ' the numbering.
            For woInt As Integer = 0 To smg.WIDs.Count - 1

                If smg.WIDs(woInt).QuestionGroups("Internal Use") IsNot Nothing Then

                    If smg.WIDs(woInt).QuestionGroups("Internal Use").Questions("Accessories Notes") IsNot Nothing Then
                        Dim accwinques As Question = smg.WIDs(woInt).QuestionGroups("Internal Use").Questions("Accessories Notes")
                        If accwinques.CurrentStringValue <> "" And accwinques.Visible = True Then
                            accStringValue = accStringValue & "/Unit " & (woInt + 1) & ":" & accwinques.CurrentStringValue
                        End If
                    End If

                    If smg.WIDs(woInt).QuestionGroups("Internal Use").Questions("Mulling Notes") IsNot Nothing Then
                        Dim mullingwinques As Question = smg.WIDs(woInt).QuestionGroups("Internal Use").Questions("Mulling Notes")
                        If mullingwinques.CurrentStringValue <> "" And mullingwinques.Visible = True Then
                            mullStringValue = mullStringValue & "/Unit " & (woInt + 1) & ":" & mullingwinques.CurrentStringValue
                        End If
                    End If

                    If smg.WIDs(woInt).QuestionGroups("Internal Use").Questions("Final Assembly Notes") IsNot Nothing Then
                        Dim assyingques As Question = smg.WIDs(woInt).QuestionGroups("Internal Use").Questions("Final Assembly Notes")
                        If assyingques.CurrentStringValue <> "" And assyingques.Visible = True Then
                            comboStringValue = comboStringValue & "/Unit " & (woInt + 1) & ":" & assyingques.CurrentStringValue
                        End If
                    End If

                    If smg.WIDs(woInt).QuestionGroups("Internal Use").Questions("Shipping Notes") IsNot Nothing Then
                        Dim shipques As Question = smg.WIDs(woInt).QuestionGroups("Internal Use").Questions("Shipping Notes")
                        If shipques.CurrentStringValue <> "" And shipques.Visible = True Then
                            shipStringValue = shipStringValue & "/Unit " & (woInt + 1) & ":" & shipques.CurrentStringValue
                        End If
                    End If

                End If

            Next


            'Add Instructions for Accessories Notes (Applied to EACH unit)

            If instguide.Instructions("Accessory Notes (Applied to Each Selected Unit)") Is Nothing And accStringValue <> "" Then
                ' Removes only the leading separator, so "/Unit 1:A/Unit 3:B" becomes "Unit
                ' 1:A/Unit 3:B". The block runs only when the summary is non-empty and the guide
                ' has no Accessory Notes instruction yet, so every such guide receives the same
                ' summary.
                If accStringValue.StartsWith("/") Then
                    accStringValue = accStringValue.Remove(0, 1)
                End If
                Dim accstrmbi As MultilevelBomInstruction = New MultilevelBomInstruction("Accessory Notes (Applied to Each Selected Unit)", accStringValue)
                instguide.Instructions.Add(accstrmbi)
            End If

            ' Follows the accessories pattern: an instruction already stored under this name takes
            ' precedence over the summary.
            If instguide.Instructions("Mulling Notes (Applied to Each Selected Unit)") Is Nothing And mullStringValue <> "" Then
                If mullStringValue.StartsWith("/") Then
                    mullStringValue = mullStringValue.Remove(0, 1)
                End If
                Dim accstrmbi As MultilevelBomInstruction = New MultilevelBomInstruction("Mulling Notes (Applied to Each Selected Unit)", mullStringValue)
                instguide.Instructions.Add(accstrmbi)
            End If

            ' The final assembly summary follows the same rule, gated on the guide lacking this
            ' exact instruction name.
            If instguide.Instructions("Final Assembly Notes (Applied to Each Selected Unit)") Is Nothing And comboStringValue <> "" Then
                If comboStringValue.StartsWith("/") Then
                    comboStringValue = comboStringValue.Remove(0, 1)
                End If
                Dim accstrmbi As MultilevelBomInstruction = New MultilevelBomInstruction("Final Assembly Notes (Applied to Each Selected Unit)", comboStringValue)
                instguide.Instructions.Add(accstrmbi)
            End If

            ' The shipping summary likewise joins per-unit segments and is added only once per
            ' guide.
            If instguide.Instructions("Shipping Notes (Applied to Each Selected Unit)") Is Nothing And shipStringValue <> "" Then
                If shipStringValue.StartsWith("/") Then
                    shipStringValue = shipStringValue.Remove(0, 1)
                End If
                Dim accstrmbi As MultilevelBomInstruction = New MultilevelBomInstruction("Shipping Notes (Applied to Each Selected Unit)", shipStringValue)
                instguide.Instructions.Add(accstrmbi)
            End If

            'Convert jamb depth and jamb extension width to decimal
            Dim concatJambDepth As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth")
            ' Both values come from the parent wrapping's Casing-Jambs-Trim group as fraction
            ' strings. The raw strings are kept because the fractional-inch instructions below
            ' reuse them verbatim, while Frac2Num supplies the decimals.
            Dim concatJambBase As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False)
            Dim OverallJambDepth As Single = CSng(CommonConstants.Frac2Num(concatJambDepth))
            Dim BasicJambDepth As Single = CSng(CommonConstants.Frac2Num(concatJambBase))
            ' Vinyl only: the extension width is the overall depth minus the base depth, so an
            ' overall depth of 6.5625 and a base of 4.5625 give 2. The four entries go only to
            ' interior or extension jamb guides, and only when that difference is positive.
            If CC_IsVinyl(common.Windows(0)) Then

                Dim jambExtensionWidth As Single = OverallJambDepth - BasicJambDepth
                Dim jambExtensionWidthFraction As String = GeneralMath.ConvertDecimalToFraction(jambExtensionWidth, 0.015625F) & """"
                If instguidename = "Interior Casing/Accessories" Or instguidename.Contains("Extension Jambs") = True Then 'add jamb extension overall width question in the guide
                    If jambExtensionWidth > 0 Then
                        Dim mbi7 As New MultilevelBomInstruction("Basic Jamb Depth", BasicJambDepth)
                        instguide.Instructions.Add(mbi7)

                        Dim mbi8 As New MultilevelBomInstruction("Basic Jamb Depth (Fractional Inches)", concatJambBase)
                        instguide.Instructions.Add(mbi8)

                        Dim mbi9 As New MultilevelBomInstruction("Jamb Extension Width", jambExtensionWidth)
                        instguide.Instructions.Add(mbi9)

                        Dim mbi10 As New MultilevelBomInstruction("Jamb Extension Width (Fractional Inches)", jambExtensionWidthFraction)
                        instguide.Instructions.Add(mbi10)
                    End If
                End If
            End If
            'Overal Jamb Depth
            If concatJambDepth <> "" Then
                ' Added to every guide whenever a jamb depth string exists, as both the parsed
                ' decimal and the original fraction text.
                Dim mbi5 As New MultilevelBomInstruction("Overall Jamb Depth", OverallJambDepth)
                instguide.Instructions.Add(mbi5)

                Dim mbi6 As New MultilevelBomInstruction("Overall Jamb Depth (Fractional Inches)", concatJambDepth)
                instguide.Instructions.Add(mbi6)
            End If


            ' The guide description is overwritten with its name each time this method runs.
            instguide.Description = instguide.Name
            'Add loose jambs instructions to Parts
            If instguidename = "Interior Casing/Accessories" Or instguidename.Contains("Extension Jambs") = True Then 'add jamb extension overall width question in the guide
                ' Loose flags invert the applied answer: "Yes" gives "No", and "No" or "Component
                ' Back-Order" gives "Yes". Any other non-empty answer leaves the flag empty, but
                ' it is still written to matching parts, with no name check.
                Dim jambs_applied As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied")
                Dim loose_jambs As String = ""
                Dim inter_case_acc As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Interior Casing/Accessories")
                Dim interior_casing_accessories As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories")
                If jambs_applied <> "" Then
                    If jambs_applied = "Yes" Then
                        loose_jambs = "No"
                    ElseIf jambs_applied = "No" Or jambs_applied = "Component Back-Order" Then
                        loose_jambs = "Yes"
                    End If
                    For Each part As MultilevelBomPart In instguide.Parts
                        ' The clips test must come first, because "Extension Jamb Clips" also
                        ' contains "Extension Jamb" and would otherwise be labeled as loose jambs.
                        If part.Description.Contains("Extension Jamb Clips") Then
                            Dim mbi8 As New MultilevelBomInstruction("Loose Jamb Clips", loose_jambs)
                            part.Instructions.Add(mbi8)
                        ElseIf part.Description.Contains("Extension Jamb") Then
                            Dim mbi9 As New MultilevelBomInstruction("Loose Jambs", loose_jambs)
                            part.Instructions.Add(mbi9)
                        End If
                    Next 'PART
                End If
            ElseIf instguidename = "Exterior Casing/Accessories" Then
                Dim inter_case_acc As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories")
                ' Exterior casing flags are set only for vinyl windows, with the same Yes/No
                ' inversion. They go to every part of the guide, and the name check keeps it to
                ' one per part.
                If inter_case_acc <> "" And CC_IsVinyl(common.Windows(0)) Then
                    Dim loose_inter_case_acc As String = ""
                    If inter_case_acc = "Yes" Then
                        loose_inter_case_acc = "No"
                    ElseIf inter_case_acc = "No" Or inter_case_acc = "Component Back-Order" Then
                        loose_inter_case_acc = "Yes"
                    End If

                    For Each part As MultilevelBomPart In instguide.Parts
                        Dim mbi8 As New MultilevelBomInstruction("Loose Exterior Casing/Accessories", loose_inter_case_acc)
                        If part.Instructions("Loose Exterior Casing/Accessories") Is Nothing Then
                            part.Instructions.Add(mbi8)
                        End If
                    Next 'PART

                End If
            ElseIf instguidename = "Bow/Bay Accessories" Then
                ' Bow/Bay values are copied unchanged, not inverted. Each non-empty value becomes
                ' one instruction instance, added to every part whose description contains the
                ' matching text.
                Dim insulated_platform As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Insulated Platform")
                Dim support_brackets As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Support Brackets")
                Dim cable_support As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Cable Support")
                If insulated_platform <> "" Then
                    Dim mbi41 As New MultilevelBomInstruction("Loose Insulated Platform", insulated_platform)
                    For Each part As MultilevelBomPart In instguide.Parts
                        If part.Description.Contains("Insulated Platform") Then
                            part.Instructions.Add(mbi41)
                        End If
                    Next 'PART
                End If
                If support_brackets <> "" Then
                    Dim mbi41 As New MultilevelBomInstruction("Loose Support Brackets", support_brackets)
                    For Each part As MultilevelBomPart In instguide.Parts
                        If part.Description.Contains("Support Brackets") Then
                            part.Instructions.Add(mbi41)
                        End If
                    Next 'PART
                End If
                If cable_support <> "" Then
                    Dim mbi41 As New MultilevelBomInstruction("Loose Cable Support Kit", cable_support)
                    For Each part As MultilevelBomPart In instguide.Parts
                        If part.Description.Contains("Cable Support") Then
                            part.Instructions.Add(mbi41)
                        End If
                    Next 'PART
                End If
            ElseIf instguidename = "Parent Window Assembly Instructions" Then
                ' The parent guide also records the first window's series name.
                Dim mbi42 As New MultilevelBomInstruction("Series", common.Windows(0).SeriesName.ToString)
                instguide.Instructions.Add(mbi42)
            End If

        Next 'GUIDE
    End Sub
#End Region
End Class
