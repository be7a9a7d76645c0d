' Adds packaging-schedule part instructions, route codes and EDI part instructions to the
' multilevel bill of materials held in a VSACommon.
' AddComponentPartPackagingScheduleAndRoutings_Vinyl checks the first window's series, then passes
' every root assembly to a recursive helper that walks all child assemblies. Those roots come from
' the common BOM, from each window, from each window set's parent-group additional lines and from
' the common additional lines. AddPDL_ImpactRoutingsForgent adds route codes to each window's
' "Unit" assembly, AddToCutLengtAnodizedExtrusionParts lengthens one part's EDI length, and
' AddEDIInstructions_FentechPO copies question, dimension, mull, casing and grille values onto
' unit parts. Every method edits the BOM objects in place and returns nothing.
Imports TormeVex
Imports TormeVex.GeneralMath
Imports WeltaRia

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Entry point for the loose-cut packaging pass. Nothing is changed unless the first window
    ''' belongs to one of the three listed series. Otherwise every reachable assembly tree is handed
    ''' to AddComponentPartPackagingScheduleAndRoutings_Vinyl2.
    ''' </summary>
    Private Sub AddComponentPartPackagingScheduleAndRoutings_Vinyl(ByRef common As VSACommon)
        '
        'only run this for Manawa for now bcuz not sure if other accounts send us the manawa loose route code also.
        '
        If common.Windows(0).SeriesName <> "Forgent Series" And common.Windows(0).SeriesName <> "Teutonic Series" _
            And common.Windows(0).SeriesName <> "Parts" Then
            Return
        End If
        ' The common (order-level) BOM roots are processed first. The helper recurses on its own,
        ' so only top-level assemblies need to be listed here.
        Dim oAssembly As MultilevelBom
        For Each oAssembly In common.MultiLevelBOM
            AddComponentPartPackagingScheduleAndRoutings_Vinyl2(common, oAssembly)
        Next
        Dim oWindow As AWindow
        ' Each window's own BOM roots are processed next. The helper is called once per root, and
        ' each call covers that root's whole subtree.
        For Each oWindow In common.Windows
            Dim wAssembly As MultilevelBom
            For Each wAssembly In oWindow.MultiLevelBOM
                AddComponentPartPackagingScheduleAndRoutings_Vinyl2(common, wAssembly)
            Next
        Next
        '
        'do it for all units also.
        '
        Dim oWindowSet As Windowset
        ' Window sets reach their units through ParentWindowGroup.AdditionalLines. Each of those
        ' lines has its own MultiLevelBOM, and every root in it is passed to the helper.
        For Each oWindowSet In common.WindowSets
            Dim i As Integer
            ' The bound is Count - 1, so a group with no additional lines runs the loop zero
            ' times.
            For i = 0 To oWindowSet.ParentWindowGroup.AdditionalLines.Count - 1
                Dim unitAssembly As MultilevelBom
                For Each unitAssembly In oWindowSet.ParentWindowGroup.AdditionalLines(i).MultiLevelBOM
                    AddComponentPartPackagingScheduleAndRoutings_Vinyl2(common, unitAssembly)
                Next
            Next
        Next
        Dim l As Integer
        ' Order-level additional lines are handled the same way as the window-set ones, again with
        ' a zero-count list skipped.
        For l = 0 To common.AdditionalLines.Count - 1
            Dim unitAssembly As MultilevelBom
            For Each unitAssembly In common.AdditionalLines(l).MultiLevelBOM
                AddComponentPartPackagingScheduleAndRoutings_Vinyl2(common, unitAssembly)
            Next
        Next

    End Sub
    ''' <summary>
    ''' Recursive worker. If this assembly carries the checked route code, every part with a "Cut
    ''' Length" instruction is tagged with a packaging schedule instruction. Then the same check
    ''' runs on each child assembly, whether or not this one matched.
    ''' </summary>
    Private Sub AddComponentPartPackagingScheduleAndRoutings_Vinyl2(ByRef common As VSACommon, ByVal oAssembly As MultilevelBom)
        ' The route code test is made per assembly. A child is tagged only when it carries the
        ' code itself, not when only its parent does.
        If BOM_CheckRouteCodeExist(oAssembly, "Manawa Loose 2") Then
            Dim oPart As MultilevelBomPart
            For Each oPart In oAssembly.Parts
                ' Parts without a "Cut Length" instruction are left untouched, so only cut parts
                ' get a packaging schedule.
                If oPart.Instructions("Cut Length") IsNot Nothing Then
                    ' The choice between the two schedules is a substring match on the part
                    ' description. For example, "Vinyl Extension Jamb 4-9/16" gets the 1281M
                    ' schedule, and any other cut part falls to the 1074M branch.
                    If oPart.Description.Contains("Extension Jamb") Or oPart.Description.Contains("Casing Stop") Then
                        '
                        'Set the Packaging Schedule 1281 for these parts.
                        '
                        AddNewPartInstruction(oPart, "1281M - Cut Accessories Parts List", oAssembly.Name)
                    Else
                        ' The assembly name is passed as the value of the new part instruction.
                        AddNewPartInstruction(oPart, "1074M - Shipped Loose Cut Parts List", oAssembly.Name)
                        ' These two assembly instructions run once for each matching part. An
                        ' assembly with three such cut parts makes three calls for each
                        ' instruction name.
                        AddNewAssembyInstruction(oAssembly, "Destination", "MANAWA")

                        AddNewAssembyInstruction(oAssembly, "Return Department", "MANAWA")
                    End If
                End If
            Next
        End If
        ' Enumerating a MultilevelBom yields its child assemblies. Recursion stops at assemblies
        ' that have no children.
        For Each oChildAssembly As MultilevelBom In oAssembly
            AddComponentPartPackagingScheduleAndRoutings_Vinyl2(common, oChildAssembly)
        Next


    End Sub

    ''' <summary>
    '''  Check to see if user selected PDL and/or impact and add route code if necessary
    ''' </summary>
    ''' <param name="common"></param>
    ''' <remarks></remarks>
    Private Sub AddPDL_ImpactRoutingsForgent(ByRef common As VSACommon)
        ' Reused for each window and reassigned at the top of every iteration.
        Dim ForgentUnitAssembly As MultilevelBom
        Dim strGrilleAppName, strPublishedAppName As String
        For Each SingleHungUnit As AWindow In common.Windows
            ' Both backend values are read before the null check, so they are fetched even when
            ' the window has no "Unit" assembly.
            ForgentUnitAssembly = SingleHungUnit.MultiLevelBOM("Unit")
            strGrilleAppName = GetGrilleAppBackEndValue(SingleHungUnit.Grilleapp)
            strPublishedAppName = GetQuestionCurrentBackEndValue(SingleHungUnit, "Performance", "Performance", True, "")
            '
            'Forgent Unit in grilleApp
            '
            If ForgentUnitAssembly IsNot Nothing Then
                ' Windows and doors are exclusive branches. The doors route is checked only when
                ' the windows route is absent on this unit assembly.
                If BOM_CheckRouteCodeExist(ForgentUnitAssembly, "Manawa Windows") Then
                    ' The PDL test needs an exact match on the grille backend value. The impact
                    ' test that follows is a substring match, so any performance value that
                    ' contains "Impact" qualifies.
                    If strGrilleAppName = "Performance Divided Lites" Then BOM_AddRouteCodes(ForgentUnitAssembly.Routing, "Manawa Windows w/PDL", 1000178)
                    ' Both checks are independent, so one unit can receive both the PDL and the
                    ' impact route codes.
                    If strPublishedAppName.Contains("Impact") Then BOM_AddRouteCodes(ForgentUnitAssembly.Routing, "Manawa Windows w/Impact", 1000179)
                ElseIf BOM_CheckRouteCodeExist(ForgentUnitAssembly, "Manawa Doors") Then
                    ' The doors branch mirrors the windows branch, using the doors route names and
                    ' their own numeric codes.
                    If strGrilleAppName = "Performance Divided Lites" Then BOM_AddRouteCodes(ForgentUnitAssembly.Routing, "Manawa Doors w/PDL", 1000181)
                    If strPublishedAppName.Contains("Impact") Then BOM_AddRouteCodes(ForgentUnitAssembly.Routing, "Manawa Doors w/Impact", 1000182)
                End If
            End If

        Next

    End Sub
    ''' <summary>
    ''' Lengthens a part's "EDI Length" by a fixed 3.0 and keeps the fractional-inch instruction in
    ''' step with the new length. The part is changed only when the EDI length exists and is
    ''' numeric.
    ''' </summary>
    Private Sub AddToCutLengtAnodizedExtrusionParts(ByVal Common As VSACommon, ByVal oPart As MultilevelBomPart)
        If (oPart.Instructions("EDI Length") IsNot Nothing) Then
            ' A non-numeric value such as "N/A" fails IsNumeric, so the method then makes no
            ' change and adds no tracking instruction.
            If (IsNumeric(oPart.Instructions("EDI Length").Value)) Then
                Dim nEDILengthAddition As Single = 3.0
                ' Worked example: a value of "48.5" becomes 48.5 + 3.0 = 51.5, and that Single is
                ' written back into the same instruction.
                Dim nEDILength As Single = CSng(oPart.Instructions("EDI Length").Value) + nEDILengthAddition
                oPart.Instructions("EDI Length").Value = nEDILength
                ' The fractional-inch instruction is updated only if it already exists. It is
                ' never created here.
                If (oPart.Instructions("EDI Length (Fractional Inches)") IsNot Nothing) Then
                    Dim sValue As String
                    ' The new decimal length goes through ConvertDecimalToFraction, and a
                    ' double-quote inch mark is appended to the text.
                    sValue = ConvertDecimalToFraction(nEDILength) & """"
                    oPart.Instructions("EDI Length (Fractional Inches)").Value = sValue
                End If
                'Add a part instruction for tracking purposes
                AddNewPartInstruction(oPart, "Length Was Changed", "Length Was changed")
            End If
        End If

    End Sub

    ''' <summary>
    ''' For each window, when both shared-function checks pass, this adds a set of "EDI ..."
    ''' instructions to every part in the window's "Unit" assembly. Questions from the window and
    ''' its wrapping are added only to parts listed for them in the attributes table. Dimensions,
    ''' subunit and glass values, mull, casing, grille and coating values are added to every part.
    ''' </summary>
    Private Sub AddEDIInstructions_FentechPO(ByVal common As VSACommon)
        '
        'dput the damned mull stuff that I cant get out of parts list, part instructions.  Man this sucks.
        'I should be able to get the information I need in the mull bom instructions but could not add them right there.
        'This is soooo damn ugly.
        '
        For Each oWindow As AWindow In common.Windows
            ' Both flags must be true, so a window that fails either check is skipped.
            Dim bIsFentechUnit As Boolean = CSSharedFunctions.CC_IsFenTechUnit(oWindow)
            Dim bIsDevSite As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(oWindow)
            If bIsDevSite And bIsFentechUnit Then
                Dim oAssembly As MultilevelBom = oWindow.MultiLevelBOM("Unit")
                If oAssembly IsNot Nothing Then

                    ' These query variables are shared across all parts and questions of the
                    ' window and are overwritten on each use.
                    Dim dtAttributes As DataTable = Nothing
                    Dim datRow As DataRow = Nothing
                    Dim strSql As String = ""
                    Dim strQuestionText As String = ""
                    Dim PartIDList As String = ""
                    For Each oPart As MultilevelBomPart In oAssembly.Parts
                        ' Declared per part so that each part starts with an empty coating value.
                        Dim strPreserveCoatingNeat As String = ""

                        For Each QuestionGroup As WeltaRia.QuestionGroup In oWindow.QuestionGroups
                            ' Groups with no visible questions are skipped whole, and hidden
                            ' questions in a visible group are skipped one at a time.
                            If QuestionGroup.HasVisibleQuestions Then
                                For Each Question As ParadigmPlus.Question In QuestionGroup.Questions
                                    If Question.Visible Then
                                        ' An exception for one question, whether from the query or
                                        ' from matching, is caught and discarded, and the loop
                                        ' moves on to the next question.
                                        Try
                                            strQuestionText = Question.BackendName
                                            strSql = "SELECT AttrValue FROM Attributes WHERE "
                                            ' The question's backend name is matched as a
                                            ' substring of Attr1, with single quotes doubled for
                                            ' the SQL literal. For example, O'Hare becomes O''Hare
                                            ' inside '%...%'.
                                            strSql &= "Attr1 like '%" & Replace(strQuestionText, "'", "''") & "%'"
                                            strSql &= " AND GroupID = 419"
                                            FillAttributeDataset(strSql, dtAttributes)
                                            For Each datRow In dtAttributes.Rows
                                                ' Each AttrValue is read as a "::"-separated list of
                                                ' part IDs.
                                                PartIDList = datRow("AttrValue").ToString
                                                If PartIDList IsNot Nothing Then
                                                    Dim strPartID As String
                                                    Dim aryIDs() As String
                                                    aryIDs = Split(PartIDList, "::")
                                                    ' UBound is at least 1 only when the text held a
                                                    ' separator. "A::B" gives two elements and is
                                                    ' scanned, but a lone "A" gives UBound 0 and is
                                                    ' never matched.
                                                    If UBound(aryIDs) >= 1 Then
                                                        For Each strPartID In aryIDs
                                                            ' Exit For leaves only the ID scan. A part matched
                                                            ' by several attribute rows gets the instruction
                                                            ' once per row.
                                                            If strPartID = oPart.ID Then
                                                                Dim questionValue As String = ""
                                                                ' The answer is turned into text by question type.
                                                                ' Discrete and yes/no questions use the current
                                                                ' answer's display name and stay empty when no
                                                                ' answer exists, and any other type also stays
                                                                ' empty.
                                                                Select Case Question.QuestionType
                                                                    Case QuestionTypes.DiscreteValues, QuestionTypes.YesNo
                                                                        If Not Question.CurrentAnswer Is Nothing Then questionValue = Question.CurrentAnswer.DisplayName
                                                                    Case QuestionTypes.FloatingValues
                                                                        questionValue = Question.CurrentFloatValue
                                                                    Case QuestionTypes.StringValue
                                                                        questionValue = Question.CurrentStringValue
                                                                End Select

                                                                ' The instruction name is the question display name
                                                                ' with an "EDI " prefix, and its value is the text
                                                                ' worked out above.
                                                                AddNewPartInstruction(oPart, "EDI " & Question.DisplayName, questionValue)
                                                                Exit For
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                            Next
                                        Catch ex As Exception
                                        End Try
                                    End If
                                Next
                            End If
                        Next


                        ' The same attribute-table matching is repeated for the question groups of
                        ' the window's ParentWrapping. Those questions are tagged onto the same
                        ' parts.
                        For Each QuestionGroup As WeltaRia.QuestionGroup In oWindow.ParentWrapping.QuestionGroups
                            If QuestionGroup.HasVisibleQuestions Then
                                For Each Question As ParadigmPlus.Question In QuestionGroup.Questions
                                    If Question.Visible Then
                                        Try
                                            strQuestionText = Question.BackendName
                                            strSql = "SELECT AttrValue FROM Attributes WHERE "
                                            strSql &= "Attr1 like '%" & Replace(strQuestionText, "'", "''") & "%'"
                                            strSql &= " AND GroupID = 419"
                                            FillAttributeDataset(strSql, dtAttributes)
                                            For Each datRow In dtAttributes.Rows
                                                PartIDList = datRow("AttrValue").ToString
                                                If PartIDList IsNot Nothing Then
                                                    Dim strPartID As String
                                                    Dim aryIDs() As String
                                                    aryIDs = Split(PartIDList, "::")
                                                    If UBound(aryIDs) >= 1 Then
                                                        For Each strPartID In aryIDs
                                                            If strPartID = oPart.ID Then
                                                                Dim questionValue As String = ""
                                                                Select Case Question.QuestionType
                                                                    Case QuestionTypes.DiscreteValues, QuestionTypes.YesNo
                                                                        If Not Question.CurrentAnswer Is Nothing Then questionValue = Question.CurrentAnswer.DisplayName
                                                                    Case QuestionTypes.FloatingValues
                                                                        questionValue = Question.CurrentFloatValue
                                                                    Case QuestionTypes.StringValue
                                                                        questionValue = Question.CurrentStringValue
                                                                End Select

                                                                AddNewPartInstruction(oPart, "EDI " & Question.DisplayName, questionValue)
                                                                Exit For
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                            Next
                                        Catch ex As Exception
                                        End Try
                                    End If
                                Next
                            End If
                        Next

                        ' Every visible window dimension is added to every part, with no
                        ' attribute-table filter.
                        For Each Dimension As ParadigmPlus.Dimension In oWindow.Dimensions
                            If Dimension.Visible Then
                                Dim strParamaterValue = ""
                                Select Case Dimension.QuestionType
                                    Case QuestionTypes.DiscreteValues, QuestionTypes.YesNo
                                        If Not Dimension.CurrentAnswer Is Nothing Then strParamaterValue = Dimension.CurrentAnswer.DisplayName
                                    Case Else
                                        ' Non-discrete dimensions use Value as text, and the unset
                                        ' marker "-1" is written out as "N/A".
                                        strParamaterValue = Dimension.Value
                                        '
                                        'Adjust "User Not Set" value from (-1 to "N/A").
                                        '
                                        If strParamaterValue = "-1" Then strParamaterValue = "N/A"
                                End Select
                                AddNewPartInstruction(oPart, "EDI " & Dimension.DisplayName, strParamaterValue)
                            End If
                        Next

                        ' Subunit questions are read without the HasVisibleQuestions group check,
                        ' though hidden questions are still skipped. Each visible one is added to
                        ' every part.
                        For Each Subunit As AWindow In oWindow.SubUnits
                            For Each QuestionGroup As WeltaRia.QuestionGroup In Subunit.QuestionGroups
                                For Each Question As ParadigmPlus.Question In QuestionGroup.Questions
                                    If Question.Visible Then
                                        Dim strParamaterValue = ""
                                        Select Case Question.QuestionType
                                            Case QuestionTypes.DiscreteValues, QuestionTypes.YesNo
                                                If Not Question.CurrentAnswer Is Nothing Then strParamaterValue = Question.CurrentAnswer.DisplayName
                                            ' String questions take their current string value as
                                            ' the parameter value.
                                            Case QuestionTypes.StringValue
                                                strParamaterValue = Question.CurrentStringValue
                                                If IsNumeric(Question.CurrentFloatValue) Then
                                                    Dim strFraction As String = ConvertDecimalToFraction(Question.CurrentFloatValue) & """"
                                                    Dim NewInstruction As New MultilevelBomInstruction(Question.DisplayName & " (Fractional Inches)", strFraction)
                                                End If
                                            Case Else
                                                ' Any type other than discrete, yes/no or string
                                                ' takes the float value as text. As with dimensions,
                                                ' "-1" becomes "N/A".
                                                strParamaterValue = Question.CurrentFloatValue
                                                If strParamaterValue = "-1" Then strParamaterValue = "N/A"
                                        End Select
                                        AddNewPartInstruction(oPart, "EDI " & Question.DisplayName, strParamaterValue)
                                    End If
                                Next
                            Next
                        Next


                        ' Only the subunits that FindSubUnits returns for "Glass" are scanned, and
                        ' their visible dimensions go to every part.
                        For Each SubWindow As Window In CommonConstants.FindSubUnits(CType(oWindow, WeltaRia.AWindow), "Glass")
                            For Each Dimension As ParadigmPlus.Dimension In SubWindow.Dimensions
                                If Dimension.Visible Then
                                    Dim strParamaterValue = ""
                                    Select Case Dimension.QuestionType
                                        Case QuestionTypes.DiscreteValues, QuestionTypes.YesNo
                                            If Not Dimension.CurrentAnswer Is Nothing Then strParamaterValue = Dimension.CurrentAnswer.DisplayName
                                        Case Else
                                            strParamaterValue = Dimension.Value
                                            '
                                            'Adjust "User Not Set" value from (-1 to "N/A").
                                            '
                                            If strParamaterValue = "-1" Then strParamaterValue = "N/A"
                                    End Select
                                    AddNewPartInstruction(oPart, "EDI " & Dimension.DisplayName, strParamaterValue)
                                End If
                            Next
                        Next

                        '
                        'Add the Mull information
                        Dim strMullConnection As String = ""
                        Dim strMullType As String = ""
                        ' The mull and casing loops read common.MultiLevelBOM, not the window's
                        ' BOM. Every part of every qualifying window therefore receives the same
                        ' order-level values.
                        For Each oMullAssembly As MultilevelBom In common.MultiLevelBOM
                            If oMullAssembly.Name.Contains("Mull") Then
                                ' Each child of an assembly whose name contains "Mull" adds its
                                ' own pair of instructions. Two mull children give two "EDI Mull
                                ' Connection" calls per part.
                                For Each oMullPart As MultilevelBom In oMullAssembly
                                    strMullConnection = GetInstructionValues(oMullPart.Instructions("Mull Connection Type"))
                                    AddNewPartInstruction(oPart, "EDI Mull Connection", strMullConnection)
                                    strMullType = GetInstructionValues(oMullPart.Instructions("Mull Type"))
                                    AddNewPartInstruction(oPart, "EDI Mull Type", strMullType)
                                Next
                            End If
                        Next
                        Dim strExteriorCasing As String = ""
                        Dim strInteriorCasing As String = ""
                        ' One call per common root assembly is made for each casing name. This
                        ' includes assemblies that do not have those instructions, whose values
                        ' come from GetInstructionValues.
                        For Each oAssmbly As MultilevelBom In common.MultiLevelBOM
                            strExteriorCasing = GetInstructionValues(oAssmbly.Instructions("Apply Exterior Casing/Accessories"))
                            AddNewPartInstruction(oPart, "EDI Apply Exterior Casing/Accessories", strExteriorCasing)

                            strInteriorCasing = GetInstructionValues(oAssmbly.Instructions("Interior Casing/Accessories"))
                            AddNewPartInstruction(oPart, "EDI Interior Casing/Accessories", strInteriorCasing)
                        Next

                        ' A window with no grille app skips this block. Otherwise each visible
                        ' grille question is added, and float answers of "-1" become "N/A".
                        If Not oWindow.Grilleapp Is Nothing Then
                            For Each Question As ParadigmPlus.Question In oWindow.Grilleapp.Questions
                                If Question.Visible Then
                                    Dim strParamaterValue As String = ""
                                    Select Case Question.QuestionType
                                        Case QuestionTypes.DiscreteValues, QuestionTypes.YesNo
                                            If Not Question.CurrentAnswer Is Nothing Then strParamaterValue = Question.CurrentAnswer.DisplayName
                                        Case QuestionTypes.FloatingValues
                                            strParamaterValue = Question.CurrentFloatValue
                                            '
                                            'Adjust "User Not Set" value from (-1 to "N/A").
                                            '
                                            If strParamaterValue = "-1" Then strParamaterValue = "N/A"
                                        Case QuestionTypes.StringValue
                                            strParamaterValue = Question.CurrentStringValue
                                    End Select
                                    AddNewPartInstruction(oPart, "EDI " & Question.DisplayName, strParamaterValue)
                                End If
                            Next
                        End If


                        Dim strGrilleApp As String = Nothing
                        ' strGrilleApp stays Nothing without a grille app, so the next check skips
                        ' the divided-lite block in that case as well as when the name is "None".
                        If Not oWindow.Grilleapp Is Nothing Then strGrilleApp = oWindow.Grilleapp.DisplayName
                        If Not strGrilleApp Is Nothing Then
                            If strGrilleApp <> "None" Then
                                Dim inNumWideGlass As BomInstruction = oAssembly.Instructions("Number Wide - Glass")
                                ' The glass bar counts are read from the unit assembly's
                                ' instructions as numbers. They are the same for every part of the
                                ' window.
                                Dim nNumBarsWide As Single = GetInstructionValues_Numeric(inNumWideGlass)
                                Dim inNumHighGlass As BomInstruction = oAssembly.Instructions("Number High - Glass")
                                Dim nNumBarsHigh As Single = GetInstructionValues_Numeric(inNumHighGlass)
                                Dim inHorBarThruVertGlass As BomInstruction = oAssembly.Instructions("Horizontal Bars Run Through Vertical")
                                Dim strHorBarThruVert As String = GetInstructionValues(inHorBarThruVertGlass)
                                Dim inBarThruGlass As BomInstruction = oAssembly.Instructions("Bring Horizontal Bars Through - Right Glass")
                                Dim strBarThruGlass As String = GetInstructionValues(inBarThruGlass)
                                Dim inRadiusBars As BomInstruction = oAssembly.Instructions("Number of Radius Bars - Glass")
                                ' The numeric result is stored in a String, so the value added
                                ' below is the number in text form.
                                Dim strRadiusBars As String = GetInstructionValues_Numeric(inRadiusBars)
                                Dim inSpokes As BomInstruction = oAssembly.Instructions("Number of Spokes - Glass")
                                Dim strSpokes As String = GetInstructionValues_Numeric(inSpokes)
                                Dim inHubType As BomInstruction = oAssembly.Instructions("Hub Type - Glass")
                                Dim strHubType As String = GetInstructionValues(inHubType)

                                ' The eight divided-lite instructions are added together, and only
                                ' when a grille app other than "None" is present.
                                AddNewPartInstruction(oPart, "EDI Divided Lites", strGrilleApp)
                                AddNewPartInstruction(oPart, "EDI Number Bars Wide", nNumBarsWide)
                                AddNewPartInstruction(oPart, "EDI Number Bars High", nNumBarsHigh)
                                AddNewPartInstruction(oPart, "EDI Horizontal Bars Run Through Vertical", strHorBarThruVert)
                                AddNewPartInstruction(oPart, "EDI Bring Horizontal Bars Through - Right Glass", strBarThruGlass)
                                AddNewPartInstruction(oPart, "EDI Number of Radius Bars - Glass", strRadiusBars)
                                AddNewPartInstruction(oPart, "EDI Number of Spokes - Glass", strSpokes)
                                AddNewPartInstruction(oPart, "EDI Hub Type - Glass", strHubType)
                            End If
                        End If

                        ' The coating and performance values come from the unit assembly's own
                        ' instructions and are added to every part, whether or not a grille app is
                        ' present.
                        Dim inInstructionPreserveCoatingNeat As BomInstruction = oAssembly.Instructions("Glass Preserve / Neat+ Coating")
                        strPreserveCoatingNeat = GetInstructionValues(inInstructionPreserveCoatingNeat)
                        AddNewPartInstruction(oPart, "EDI Glass Preserve / Neat+ Coating", strPreserveCoatingNeat)

                        Dim inInstructionPerformance As BomInstruction = oAssembly.Instructions("Performance")
                        Dim strPerformance As String = GetInstructionValues(inInstructionPerformance)
                        AddNewPartInstruction(oPart, "EDI Performance", strPerformance)
                    Next
                End If
            End If
        Next
    End Sub

End Class
