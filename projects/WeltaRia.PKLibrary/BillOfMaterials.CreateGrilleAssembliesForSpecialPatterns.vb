' Builds bill-of-materials assemblies for window units by adding children to the first multilevel
' BOM entry of a window. CreateGrilleAssembliesForSpecialPatterns handles each glass that has a
' grille division type other than "None". It works out which panel or sash that glass belongs to
' and finds the matching panel, sash or frame child in the BOM. Under that child it adds a
' "Special Grille Bars" assembly with grille bar parts, copied glass answers and selected panel
' instructions. PTACLouverAssembly instead renames the existing "Glass" child and its parts as a
' PTAC louver and copies the window's PTAC answers onto them. Both methods need MultiLevelBOM(0)
' to be populated with its children and their instructions before they are called.
Imports System.Text.RegularExpressions
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.CSSharedFunctions
Imports System.Math
Imports System.Collections.Generic
Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials


    ''' <summary>
    ''' Adds special-pattern grille assemblies under the matching panel, sash or frame child of
    ''' MultiLevelBOM(0). If the window has no multilevel BOM entries, it adds nothing.
    ''' </summary>
    Private Sub CreateGrilleAssembliesForSpecialPatterns(ByVal oWindow As WeltaRia.AWindow)

        ' The grille app back-end value is computed once per window and written on every assembly
        ' as its "Divided Lites" instruction.
        Dim strInteriorGrilleHeight As String = CSSharedFunctions.GetGrilleAppBackEndValue(oWindow.Grilleapp)

        Dim oQuestion As WeltaRia.Question
        Dim strInteriorGrilleBarSize, strInteriorGrilleBarSize2 As String

        'Determine if interior bar size and second bar size are set
        oQuestion = oWindow.Grilleapp.Questions("Bar Size")
        ' The first bar size picks the profile for the first grille bar part. It is later compared
        ' with the second size to decide whether a second bar part is needed.
        strInteriorGrilleBarSize = GetQuestionCurrentBackEndValue(oQuestion)
        ' A value that ends in an inch mark has every double quote removed, so the bare size is
        ' what gets passed to the profile lookup.
        If strInteriorGrilleBarSize.EndsWith("""") Then strInteriorGrilleBarSize = strInteriorGrilleBarSize.Replace("""", "") ' fraction added 5-27-2014

        oQuestion = oWindow.Grilleapp.Questions("Second Bar Size")
        strInteriorGrilleBarSize2 = GetQuestionCurrentBackEndValue(oQuestion)
        If strInteriorGrilleBarSize2.EndsWith("""") Then strInteriorGrilleBarSize2 = strInteriorGrilleBarSize2.Replace("""", "") ' fraction added 5-27-2014

        'Check If Is It A Direct Set
        Dim blnIsDirectSet As Boolean = CSSharedFunctions.CC_IsDirectSet(oWindow)
        ' Only the first multilevel BOM entry is used. Its children are scanned for panels, sashes
        ' and frames, and new assemblies are attached to them.
        If oWindow.MultiLevelBOM IsNot Nothing AndAlso oWindow.MultiLevelBOM.Count > 0 Then
            Dim OMultilevelBom As TormeVex.MultilevelBom

            OMultilevelBom = oWindow.MultiLevelBOM(0)

            ' panels
            If OMultilevelBom IsNot Nothing Then
                ' Holds the 1-based position of the current glass in oWindow.glass. It drives the
                ' panel estimate and the sash selection below.
                Dim intGlassCount As Integer = 0

                For Each oGlass As Glass In oWindow.glass
                    intGlassCount += 1

                    Dim oPanel As AWindow = Nothing
                    ' Finds the glass sub-unit whose first glass is this exact object, compared by
                    ' reference. If none matches, oPanel stays Nothing when it is passed to the
                    ' included-grille check further down.
                    For Each oSubUnit As AWindow In CommonConstants.FindSubUnits(oWindow, "Glass")
                        If oSubUnit.glass(0) Is oGlass Then
                            oPanel = oSubUnit
                            Exit For
                        End If
                    Next
                    ' added next line 10 - 15 - 2015 because sometimes grille division type is set by output effectof this question which did not yet run due to coded logic at the time of division type coding
                    Dim strGlassLocation5 As String = ""
                    If Not oGlass.Questions.VisibleQuestions("Grille Division Type") Is Nothing AndAlso Not oGlass.Questions.VisibleQuestions("Grille Division Type").CurrentAnswer Is Nothing AndAlso Not oGlass.Questions.VisibleQuestions("Grille Division Type").CurrentAnswer.DisplayName = "None" Then  ' don't create assemblies for divided lights


                        ' Asks the library for the glass location, which gives the default short
                        ' location prefix. If the glass is found in, or estimated to be in, a
                        ' panel, this prefix is replaced by "P" plus the panel number.
                        Dim prtLocation As Location = CType(LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GetGlassLocation", New Object() {oWindow, oGlass}), Location)
                        strGlassLocation5 = prtLocation.ToString

                        ' strGlassLocation2 holds the "Panel N" label that is compared with each
                        ' BOM child's "Panel Label" instruction. An empty value means the match
                        ' must come from the single-glass rule or from the sash name.
                        Dim strGlassLocation2 As String = ""
                        Dim intPanelCount As Integer = 0
                        Dim blnGlassInPanel As Boolean = False
                        Dim strSashName As String = ""

                        ' Panels are counted in order until the one holding this glass is found,
                        ' so intPanelCount ends as that panel's 1-based position.
                        For Each oPanel_ As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.Panel)
                            intPanelCount += 1
                            For Each oGlass2 As Glass In oPanel_.glass
                                If oGlass2 Is oGlass Then
                                    blnGlassInPanel = True
                                    Exit For
                                End If
                            Next
                            If blnGlassInPanel Then Exit For
                        Next
                        If blnGlassInPanel = True Then
                            strGlassLocation2 = "Panel " & intPanelCount
                            strGlassLocation5 = "P" & intPanelCount
                        Else

                            ' Takes the "Number Of Panels Wide" layout answer from the parent
                            ' window set. The float value is converted to Integer when it is
                            ' assigned, and it stays 0 when there is no parent or no such
                            ' question.
                            Dim strInect As Integer = 0
                            If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions("Number Of Panels Wide") Is Nothing Then strInect = oWindow.ParentWindowset.LayoutQuestions("Number Of Panels Wide").CurrentFloatValue

                            If strInect > 0 Then
                                ' Assumes the glass is spread evenly across the panels. For
                                ' example, with 6 glass and 3 panels wide there are 2 glass per
                                ' panel, so the third glass gives Ceiling(3 / 2) = 2, which
                                ' becomes "Panel 2" and "P2".
                                intPanelCount = Math.Ceiling(intGlassCount / (oWindow.glass.Count / strInect))
                                strGlassLocation2 = "Panel " & intPanelCount
                                strGlassLocation5 = "P" & intPanelCount
                            Else

                                ' With several glass and no panel layout, the Nth BOM child whose
                                ' name contains "Sash" is picked, where N is this glass's
                                ' position. The label stays empty, so only the sash name can
                                ' match.
                                If oWindow.glass.Count <> 1 Then
                                    Dim intSashPanelCount As Integer = 0
                                    For Each OMulti As MultilevelBom In OMultilevelBom
                                        If OMulti.Name.Contains("Sash") Then
                                            intSashPanelCount += 1
                                            If intSashPanelCount = intGlassCount Then
                                                strSashName = OMulti.Name
                                            End If
                                        End If
                                    Next

                                Else
                                    ' With a single glass the label is "Panel 1". Every candidate
                                    ' child matches anyway because of the glass-count test below.
                                    strGlassLocation2 = "Panel " & intGlassCount

                                End If
                            End If
                        End If
                        Dim oMulti_ As New MultilevelBom
                        For Each omultipanel As MultilevelBom In OMultilevelBom
                            ' In VB, And binds tighter than Or, so the direct-set flag only gates
                            ' "Frame" children. Children whose names contain "Panel" or "Sash"
                            ' qualify whether or not the unit is a direct set.
                            If omultipanel.Name.Contains("Panel") Or omultipanel.Name.Contains("Sash") Or omultipanel.Name.Contains("Frame") And blnIsDirectSet = True Then

                                ' A child gets the assembly if its "Panel Label" equals the
                                ' computed label, if the window has exactly one glass, or if it is
                                ' the chosen sash. With one glass, each qualifying child gets its
                                ' own assembly.
                                If GetInstructionValues(omultipanel.Instructions("Panel Label")) = strGlassLocation2 Or oWindow.glass.Count = 1 Or strSashName = omultipanel.Name Then

                                    Dim strExt As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Wood Removable", "Interior", True).ColorFinish

                                    Dim strInteriorWoodSpecies As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Wood Removable", "Interior", True).Species
                                    ' Named from the location prefix, so the second glass in panel
                                    ' 2 gives "P2 Special Grille Bars".
                                    oMulti_ = New MultilevelBom(strGlassLocation5 & " Special Grille Bars", 1)

                                    AddNewAssembyInstruction(oMulti_, "Assembly Description", strGlassLocation5 & " Special Grille Assembly")

                                    AddNewAssembyInstruction(oMulti_, "Loose Wood Grille", "Yes")

                                    AddNewAssembyInstruction(oMulti_, "Panel Label", strGlassLocation2)
                                    AddNewAssembyInstruction(oMulti_, "Divided Lites", strInteriorGrilleHeight)
                                    ' The interior bar count is fixed at 1 for special patterns
                                    ' and is not derived from the glass.
                                    AddNewAssembyInstruction(oMulti_, "Grille Bar Count Interior", 1)

                                    If Not CSSharedFunctions.CC_IsSubUnitIncludedGrille(oPanel) Then
                                        AddNewAssembyInstruction(oMulti_, "Is Subunit Included", "False")
                                    End If
                                    ' Copies the glass's visible answers as instructions keyed by
                                    ' back-end name. List answers are added only when one is
                                    ' chosen, strings only when they are non-empty, and numbers
                                    ' always.
                                    For Each obj As Question In oGlass.Questions.VisibleQuestions
                                        If obj.QuestionType = QuestionTypes.qtList Then
                                            If Not obj.CurrentAnswer Is Nothing Then
                                                AddNewAssembyInstruction(oMulti_, obj.BackendName, obj.CurrentAnswer.DisplayName)
                                            End If
                                        ElseIf obj.QuestionType = QuestionTypes.qtString Then
                                            If obj.CurrentStringValue.Length > 0 Then
                                                AddNewAssembyInstruction(oMulti_, obj.BackendName, obj.CurrentStringValue)
                                            End If
                                        ElseIf obj.QuestionType = QuestionTypes.qtNumeric Then
                                            AddNewAssembyInstruction(oMulti_, obj.BackendName, obj.CurrentFloatValue)
                                        End If
                                    Next

                                    'Add the 'Special Grille Bars' assembly
                                    For Each oAssemblyInstruction As MultilevelBomInstruction In omultipanel.Instructions
                                        ' Only the listed panel instructions are copied across,
                                        ' and any other instruction is skipped.
                                        Select Case oAssemblyInstruction.Name
                                            Case "Interior Color", "Interior Species", "Glass Label", "Glass Location", "Product Sequence", "Grille Pattern", "Sash Material", "Exterior Color", "Panel Sticking Width", "Panel Sticking Width (Fractional Inches)", "Panel Species", "Panel Designation", "Bar Size", "Bar Size 2"
                                            Case Else
                                                Continue For
                                        End Select
                                        ' A name that is already present, for example one written
                                        ' from a glass answer above, is kept. This means glass
                                        ' values take precedence over the panel's values.
                                        If oMulti_.Instructions(oAssemblyInstruction.Name) Is Nothing Then
                                            AddNewAssembyInstruction(oMulti_, oAssemblyInstruction.Name, oAssemblyInstruction.Value)
                                        End If
                                    Next

                                    Dim ProductionLine As String = LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", New Object() {oWindow, "Unit"})

                                    'Special patterns parts, assembly instruction and route step
                                    Dim oPart As New MultilevelBomPart("SpecialInteriorGrilleBar", 1)
                                    oPart.Description = "Interior Grille Bar Special Pattern"

                                    Dim strSpecialInterior_PartProfile As String = LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GetGrillePDLPartProfile_WoodProducts", New Object() {oWindow, "Interior", strInteriorGrilleBarSize, "Wood Removable"})
                                    oPart.ID = strSpecialInterior_PartProfile

                                    AddNewPartInstruction(oPart, "Part Class", "Wood Part")
                                    AddNewPartInstruction(oPart, "Profile", strSpecialInterior_PartProfile)
                                    AddNewPartInstruction(oPart, "Part Type", "Grille Bar")
                                    ' The cut length is a constant 72 and does not depend on the
                                    ' bar size or the glass size. The "Match Bars ID" of 1 marks
                                    ' this part as the first bar size.
                                    AddNewPartInstruction(oPart, "Cut Length", 72)
                                    AddNewPartInstruction(oPart, "Bar Location", "Interior")
                                    AddNewPartInstruction(oPart, "Match Bars ID", 1)

                                    AddNewPartInstruction(oPart, "1091W - Wood Grille Assembly Parts List", strSpecialInterior_PartProfile)
                                    oMulti_.Parts.Add(oPart)

                                    ' A second bar part, with Match Bars ID 2, is added only when
                                    ' the second size is set, is not "None" and differs from the
                                    ' first size. Two equal sizes therefore give a single part.
                                    If strInteriorGrilleBarSize <> strInteriorGrilleBarSize2 And strInteriorGrilleBarSize2 <> "None" And strInteriorGrilleBarSize2 <> "" Then
                                        Dim oPart2 As New MultilevelBomPart("SpecialInteriorGrilleBar", 1)
                                        oPart2.Description = "Interior Grille Bar Special Pattern"

                                        strSpecialInterior_PartProfile = LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GetGrillePDLPartProfile_WoodProducts", New Object() {oWindow, "Interior", strInteriorGrilleBarSize2, "Wood Removable"})
                                        oPart2.ID = strSpecialInterior_PartProfile

                                        AddNewPartInstruction(oPart2, "Part Class", "Wood Part")
                                        AddNewPartInstruction(oPart2, "Profile", strSpecialInterior_PartProfile)
                                        AddNewPartInstruction(oPart2, "Part Type", "Grille Bar")
                                        AddNewPartInstruction(oPart2, "Cut Length", 72)
                                        AddNewPartInstruction(oPart2, "Bar Location", "Interior")
                                        AddNewPartInstruction(oPart2, "Match Bars ID", 2)

                                        AddNewPartInstruction(oPart2, "1091W - Wood Grille Assembly Parts List", strSpecialInterior_PartProfile)
                                        oMulti_.Parts.Add(oPart2)
                                    End If

                                    'Add the Grille Surround information
                                    LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "AddGrilleBOMAssemblies_GrilleSurround_WoodProducts", New Object() {oWindow, oGlass, oMulti_})

                                    'Add 1091 instruction
                                    For Each oPart3 As MultilevelBomPart In oMulti_.Parts
                                        ' At this point strSpecialInterior_PartProfile holds the
                                        ' second bar profile if a second part was added, and the
                                        ' first bar profile otherwise. Every part except the first
                                        ' bar part, which already has its own, gets that one value,
                                        ' including parts added by the surround call.
                                        If oPart3 Is oPart Then Continue For
                                        ' The first bar part is skipped because its 1091W
                                        ' instruction was already set from its own profile when it
                                        ' was created.
                                        AddNewPartInstruction(oPart3, "1091W - Wood Grille Assembly Parts List", strSpecialInterior_PartProfile)
                                    Next

                                    If Not oMulti_ Is Nothing Then
                                        ' The finished assembly becomes a child of the matched
                                        ' panel, sash or frame entry.
                                        omultipanel.Add(oMulti_)
                                    End If

                                End If
                            End If
                        Next
                    End If
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Turns the first child of MultiLevelBOM(0) that is named exactly "Glass" into a PTAC louver
    ''' assembly. If no such child exists, it leaves the BOM unchanged.
    ''' </summary>
    Private Sub PTACLouverAssembly(ByVal oWindow As AWindow)
        Dim AssemblyDriver As MultilevelBom = oWindow.MultiLevelBOM(0)

        Dim OMultiLoose As MultilevelBom = Nothing
        If AssemblyDriver IsNot Nothing Then
            For Each omultibom As MultilevelBom In AssemblyDriver
                ' Only the first child named "Glass" is taken, and the loop stops there.
                If omultibom.Name = "Glass" Then OMultiLoose = omultibom : Exit For
            Next
            If OMultiLoose IsNot Nothing Then
                OMultiLoose.Name = "PTAC Louver"
                OMultiLoose.Description = "PTAC Louver"
                ' Every part under the assembly gets the same ID and description and is marked as
                ' a special order.
                For Each Opart As MultilevelBomPart In OMultiLoose.Parts
                    Opart.ID = "PTACLouver"
                    Opart.Description = "PTAC Louver"
                    Opart.SpecialOrder = True

                    ' The PTAC questions are walked once per part, so with several parts the
                    ' assembly receives the same instructions once for each part.
                    If Not oWindow.QuestionGroups("PTAC") Is Nothing Then
                        For Each Ques As Question In oWindow.QuestionGroups("PTAC").Questions
                            If Ques.QuestionType = QuestionTypes.qtList Then
                                ' List answers are copied only when an answer is chosen and the
                                ' question is visible. Both the assembly and the part get the
                                ' answer's display name.
                                If Not Ques.CurrentAnswer Is Nothing And Ques.Visible = True Then
                                    AddNewAssembyInstruction(OMultiLoose, Ques.DisplayName, Ques.CurrentAnswer.DisplayName)
                                    AddNewPartInstruction(Opart, Ques.DisplayName, Ques.CurrentAnswer.DisplayName)
                                End If
                            ElseIf Ques.QuestionType = QuestionTypes.qtString And Ques.Visible = True Then
                                ' Visible string answers are copied even when they are empty,
                                ' unlike in the grille method, which skips empty strings.
                                AddNewAssembyInstruction(OMultiLoose, Ques.DisplayName, Ques.CurrentStringValue)
                                AddNewPartInstruction(Opart, Ques.DisplayName, Ques.CurrentStringValue)

                            ElseIf Ques.QuestionType = QuestionTypes.qtNumeric And Ques.Visible = True Then
                                ' Visible numeric answers are copied as their float value, keyed
                                ' by the question's display name.
                                AddNewAssembyInstruction(OMultiLoose, Ques.DisplayName, Ques.CurrentFloatValue)
                                AddNewPartInstruction(Opart, Ques.DisplayName, Ques.CurrentFloatValue)

                            End If

                        Next
                    End If
                Next

            End If
        End If
    End Sub


End Class
