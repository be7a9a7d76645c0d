' Builds the bill of materials for a single loose wood part ordered on its own. It first adds a
' common-instructions assembly to the order-level BOM. It then copies the root window's and its
' wood-part sub-units' question answers onto the root window's first BOM as assembly instructions.
' Those instructions are read back to build one or two parts, optional holder sub-assemblies,
' routings, lead times and shipping or packaging instructions. Instructions are added first and
' queried by name later, so the answer-copying loops must run before any GetInstructionValues
' lookup. Sorting and the work-order calls at the end run even when there is no root window.
Imports WeltaRia
Imports WeltaRia.Enumerations
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.CommonConstants
Imports TormeVex
Imports TormeVex.GeneralMath
Imports TormeVex.SVRCommon
Imports System.Data.SqlClient
Imports WeltaRia.PKLibrary.PartModule
Imports WeltaRia.PKLibrary.Orders
Imports WeltaRia.PKLibrary.Labels

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    Private Sub StandAloneWoodPartBOM(ByVal Common As VSACommon)

        ' The common-instructions assembly is held in cmbl for the whole method. Shipping-label
        ' and work-order-type instructions added near the end still land on this same object after
        ' it has been added to Common.MultiLevelBOM.
        Dim cmbl As New MultilevelBom("Common Instructions", 1)
        cmbl.Description = "Common Instructions"
        AddNewAssembyInstruction(cmbl, "Assembly Description", "Common Instructions")
        AddNewAssembyInstruction(cmbl, "Production Line", "Loose Components Parts")
        AddNewAssembyInstruction(cmbl, "Mac-Pac Order Base Line Number", "N/A")
        AddNewAssembyInstruction(cmbl, "Container Type", Common.CategoryCode)
        AddNewAssembyInstruction(cmbl, "Loose", "Order Loose")
        Common.MultiLevelBOM.Add(cmbl)

        ' STEP #1 - Instantiate the invisible root window
        Dim RootWindow As WeltaRia.AWindow = Nothing
        If Not Common.Windows(0) Is Nothing Then
            RootWindow = Common.Windows(0)
        End If

        Dim BP As MultilevelBomPart
        Dim BP2 As MultilevelBomPart
        Dim bmb As MultilevelBom
        Dim dNotchLength As Single
        Dim dPlaneDownToFaceDimension As Single
        Dim strInstruction As String
        Dim strMaterialNeeded As String
        Dim strProfileValue As String
        Dim strLocation As String
        Dim strBeadHolder As String
        Dim strDW_Color As String
        Dim strDW_ColorFinish As String
        Dim strDW_Material As String
        Dim strPartNeeded As String
        Dim strPartNeeded2 As String
        Dim strPartDescription As String
        Dim strPartProfileValue As String
        Dim strCutLength As String
        Dim strPartType As String
        Dim strProfileWidth As String
        Dim strProfileDimension As String
        Dim strPlaneDownToFaceDimensionText As String
        Dim strFractionInches As String
        Dim strProfile As String()
        Dim strNotchNosing As String
        Dim strCutAngle As String
        Dim QuantityBOM As String
        Dim bAddNotchLength As Boolean
        Dim strSingleDoorHinge As String
        Dim strOperatorPreps As String
        Dim colBOMInstructions As MultilevelBomInstructionList

        Dim strProfileAndFinItem As String
        Dim dCutLength As Single
        Dim dAdjDimForCpl As Single
        Dim dSectionWidth As Single
        Dim dMargin As Single
        Dim dNumSections As Single

        ' Everything that builds parts, routings and lead times runs only when a root window
        ' exists. Without one, only the sorting and the final work-order calls below run.
        If Not RootWindow Is Nothing Then
            ' bmb is the root window's first BOM. Every GetInstructionValues call later in the
            ' method reads instructions that these loops wrote onto it.
            bmb = Common.Windows(0).MultiLevelBOM(0)
            For Each qg As QuestionGroup In Common.Windows(0).QuestionGroups
                ' Only visible questions are copied. The branch order gives a chosen answer
                ' priority, then a text value, then a decimal value. A decimal also gets a second
                ' instruction rounded to the nearest 1/64 inch with an inch mark. For example,
                ' 2.53 becomes the nearest 64th of an inch. Names containing "(Days)" are skipped
                ' for that second instruction, because they are not lengths.
                For Each q As Question In qg.Questions.VisibleQuestions
                    If Not q.CurrentAnswer Is Nothing And q.Visible = True Then
                        AddNewAssembyInstruction(bmb, q.DisplayName, q.CurrentAnswer.DisplayName)
                    ElseIf q.Visible = True And q.QuestionType = ParadigmPlus.QuestionTypes.Text Then
                        AddNewAssembyInstruction(bmb, q.DisplayName, q.CurrentStringValue)
                    ElseIf q.Visible = True And q.QuestionType = ParadigmPlus.QuestionTypes.DecimalNumeric Then
                        AddNewAssembyInstruction(bmb, q.DisplayName, q.CurrentFloatValue)
                        If IsNumeric(q.CurrentFloatValue) = True And q.DisplayName.Contains("(Days)") = False Then
                            strFractionInches = ConvertDecimalToFraction(q.CurrentFloatValue, 0.015625F, RoundDirection.Nearest) & Chr(34)
                            AddNewAssembyInstruction(bmb, q.DisplayName & " (Fractional Inches)", strFractionInches)
                        End If
                    End If
                Next
            Next

            ' Sub-unit questions are copied on the same rules as above, except in the "Internal
            ' Use" group. There, questions are copied whatever their visibility. Text is copied
            ' only when it is not empty, and decimals always get the fractional-inch form, even
            ' for "(Days)" names.
            For Each subw As WeltaRia.AWindow In Common.Windows(0).SubUnits.GetByType(SubUnitTypes.Single_Wood_Part)
                For Each qg As QuestionGroup In subw.QuestionGroups
                    For Each q As Question In qg.Questions
                        If qg.BackendName <> "Internal Use" Then
                            If Not q.CurrentAnswer Is Nothing And q.Visible = True Then
                                AddNewAssembyInstruction(bmb, q.DisplayName, q.CurrentAnswer.DisplayName)
                            ElseIf q.Visible = True And q.QuestionType = ParadigmPlus.QuestionTypes.Text Then
                                AddNewAssembyInstruction(bmb, q.DisplayName, q.CurrentStringValue)
                            ElseIf q.Visible = True And q.QuestionType = ParadigmPlus.QuestionTypes.DecimalNumeric Then
                                AddNewAssembyInstruction(bmb, q.DisplayName, q.CurrentFloatValue)
                                If IsNumeric(q.CurrentFloatValue) = True And q.DisplayName.Contains("(Days)") = False Then
                                    strFractionInches = ConvertDecimalToFraction(q.CurrentFloatValue, 0.015625F, RoundDirection.Nearest) & Chr(34)
                                    AddNewAssembyInstruction(bmb, q.DisplayName & " (Fractional Inches)", strFractionInches)
                                End If
                            End If
                        ElseIf qg.BackendName = "Internal Use" Then
                            If Not q.CurrentAnswer Is Nothing Then
                                AddNewAssembyInstruction(bmb, q.DisplayName, q.CurrentAnswer.DisplayName)
                            ElseIf q.QuestionType = ParadigmPlus.QuestionTypes.Text Then
                                strMaterialNeeded = q.DisplayName
                                If q.CurrentStringValue <> "" Then
                                    AddNewAssembyInstruction(bmb, q.DisplayName, q.CurrentStringValue)
                                End If
                            ElseIf q.QuestionType = ParadigmPlus.QuestionTypes.DecimalNumeric Then
                                AddNewAssembyInstruction(bmb, q.DisplayName, q.CurrentFloatValue)
                                If IsNumeric(q.CurrentFloatValue) = True Then
                                    strFractionInches = ConvertDecimalToFraction(q.CurrentFloatValue, 0.015625F, RoundDirection.Nearest) & Chr(34)
                                    AddNewAssembyInstruction(bmb, q.DisplayName & " (Fractional Inches)", strFractionInches)
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' These fixed instructions go onto bmb after the copied answers. The reads that follow
            ' take their inputs from instructions named after the questions.
            AddNewAssembyInstruction(bmb, "Product", "Wood Part")
            AddNewAssembyInstruction(bmb, "Work Center", "Loose Component Parts")
            AddNewAssembyInstruction(bmb, "Series", Common.Windows(0).SeriesName.ToString)
            AddNewAssembyInstruction(bmb, "Product Sequence", "Shipping")
            strProfileValue = GetInstructionValues(bmb.Instructions("Component Profile"))
            strProfileAndFinItem = GetInstructionValues(bmb.Instructions("Part Category"))
            strCutLength = GetInstructionValues(bmb.Instructions("Component Part Length"))
            strNotchNosing = GetInstructionValues(bmb.Instructions("For Radius/Geometric Unit"))
            ' The variable names do not match the questions they read. strLocation holds the
            ' "Which Piece" answer, strBeadHolder holds "Location", and strCutAngle holds "Include
            ' Bead Holder". The rest of the method uses them by these meanings.
            strLocation = CommonConstants.GetQuestionCurrentBackEndValue(RootWindow, "Component Parts", "Which Piece", True, "")
            strBeadHolder = CommonConstants.GetQuestionCurrentBackEndValue(RootWindow, "Component Parts", "Location", True, "")
            strCutAngle = CommonConstants.GetQuestionCurrentBackEndValue(RootWindow, "Component Parts", "Include Bead Holder", True, "")

            strInstruction = ""
            strDW_Color = ""
            strDW_ColorFinish = ""
            strDW_Material = ""
            ' An "Interior Part" or "Exterior Part" location takes finish, color, color-finish and
            ' material from the shared species lookup, with one call per property. Any other
            ' location uses the Finish Type and Color answers, falling back to the finish when
            ' color is empty, and the Species instruction. In that case strDW_ColorFinish stays
            ' empty.
            Select Case strBeadHolder
                Case "Interior Part"
                    strInstruction = CSSharedFunctions.GetSpeciesFinishColorDescription(RootWindow, "Wood Part", "Interior", True).Finish
                    strDW_Color = CSSharedFunctions.GetSpeciesFinishColorDescription(RootWindow, "Wood Part", "Interior", True).DW_Color
                    strDW_ColorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(RootWindow, "Wood Part", "Interior", True).DW_ColorFinish
                    strDW_Material = CSSharedFunctions.GetSpeciesFinishColorDescription(RootWindow, "Wood Part", "Interior", True).DW_Material
                Case "Exterior Part"
                    strInstruction = CSSharedFunctions.GetSpeciesFinishColorDescription(RootWindow, "Wood Part", "Exterior", True).Finish
                    strDW_Color = CSSharedFunctions.GetSpeciesFinishColorDescription(RootWindow, "Wood Part", "Exterior", True).DW_Color
                    strDW_ColorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(RootWindow, "Wood Part", "Interior", True).DW_ColorFinish
                    strDW_Material = CSSharedFunctions.GetSpeciesFinishColorDescription(RootWindow, "Wood Part", "Exterior", True).DW_Material
                Case Else
                    strInstruction = CommonConstants.GetQuestionCurrentBackEndValue(RootWindow, "Component Parts", "Finish Type", True, "")
                    strDW_Color = CommonConstants.GetQuestionCurrentBackEndValue(RootWindow, "Component Parts", "Color", True, "")
                    If strDW_Color = "" Then
                        strDW_Color = strInstruction
                    End If
                    strDW_Material = GetInstructionValues(bmb.Instructions("Species"))
            End Select

            strProfileWidth = GetInstructionValues(bmb.Instructions("Profile Width"))
            strProfileDimension = GetInstructionValues(bmb.Instructions("Profile Thickness"))
            strPlaneDownToFaceDimensionText = GetInstructionValues(bmb.Instructions("Plane Down To This Face Dimension"))
            dPlaneDownToFaceDimension = GetInstructionValues_Numeric(bmb.Instructions("Plane Down To This Face Dimension"))
            ' The part's profile value defaults to the profile width. A non-empty plane-down face
            ' dimension that differs from the width replaces it, converted to a fraction when
            ' numeric. That dimension also fills in an empty width. The value is later prefixed to
            ' the part description with an inch mark.
            strPartProfileValue = strProfileWidth
            If strPlaneDownToFaceDimensionText.Length > 0 Then
                If strPlaneDownToFaceDimensionText <> strProfileWidth Then
                    strPartProfileValue = strPlaneDownToFaceDimensionText
                    If IsNumeric(strPartProfileValue) Then
                        strPartProfileValue = Num2Frac(strPartProfileValue)
                    End If
                    If strProfileWidth = "" Then
                        strProfileWidth = strPlaneDownToFaceDimensionText
                    End If
                End If
            End If

            strPartNeeded = ""
            strPartType = ""
            strPartDescription = strProfileAndFinItem
            ' A profile such as "Casing (4056)" is split once at the first "(". That gives part
            ' type "Casing" and part number "4056" once trailing ")" characters are trimmed. A
            ' "Custom" or "Not Listed / Custom" profile takes the part number and an upper-cased
            ' description from the custom-profile instructions instead. The description falls back
            ' to the part category when empty. Any other profile leaves the part number empty.
            If strProfileValue.Contains("(") Then
                strProfile = Split(strProfileValue, "(", 2)
                strPartType = strProfile(0)
                strPartNeeded = strProfile(1)
                strPartNeeded = strPartNeeded.Trim(")")
                strPartType = strPartType.Trim(" ")
            ElseIf strProfileValue = "Not Listed / Custom" Or strProfileValue = "Custom" Then
                strPartNeeded = GetInstructionValues(bmb.Instructions("Custom WoodPart Profile"))
                strPartNeeded = strPartNeeded.Trim(")")
                strPartNeeded = strPartNeeded.Trim(" ")
                strPartType = strProfileAndFinItem
                strPartDescription = GetInstructionValues(bmb.Instructions("Custom WoodPart Profile Description")).ToUpper
                If strPartDescription = "" Then
                    strPartDescription = strProfileAndFinItem
                End If
            End If

            ' Quantity defaults to "1" unless a Quantity instruction exists with a non-empty
            ' value. The same string quantity is used for every part and holder built below.
            QuantityBOM = "1"
            If Not bmb.Instructions.Item("Quantity") Is Nothing Then
                If bmb.Instructions.Item("Quantity").Value.Length > 0 Then
                    QuantityBOM = bmb.Instructions.Item("Quantity").Value
                End If
            End If

            ' A nine-character part number containing "/" is treated as a pair. For example,
            ' "4204/4205" becomes the main part "4204" and a second part "4205", which is built as
            ' BP2 below.
            strPartNeeded2 = ""
            If strPartNeeded.Contains("/") And strPartNeeded.Length = 9 Then
                strProfile = Split(strPartNeeded, "/", 2)
                strPartNeeded = strProfile(0)
                strPartNeeded2 = strProfile(1)
            End If

            BP = New MultilevelBomPart(strPartNeeded, QuantityBOM)
            BP.Description = strPartNeeded & "-" & strPartDescription
            ' The "Which Piece" answer takes priority for the orientation. A profile containing
            ' "SILL" sets "Sill" only when that answer is empty.
            If strLocation.Length > 0 Then
                BP.Description = BP.Description & " " & strLocation
                AddNewPartInstruction(BP, "Part Orientation", strLocation)
            ElseIf strProfileValue.Contains("SILL") Then
                BP.Description = BP.Description & " Sill"
                AddNewPartInstruction(BP, "Part Orientation", "Sill")
            End If
            ' Extra instructions are added only for specific part numbers. 4056 gets its prep
            ' choice in both the description and an instruction. 4204 gets a lock-side marker only
            ' when that answer is "Yes".
            If strPartNeeded = "4056" And GetInstructionValues(bmb.Instructions("Pre-106 Prep")) = "Yes" Then
                BP.Description = BP.Description & " Pre-106 Prep"
                AddNewPartInstruction(BP, "Pre-106 Prep", "Yes")
            ElseIf strPartNeeded = "4056" And GetInstructionValues(bmb.Instructions("Pre-106 Prep")) = "No" Then
                BP.Description = BP.Description & " 106 Prep"
                AddNewPartInstruction(BP, "Pre-106 Prep", "No")
            End If
            If strPartNeeded = "4204" And GetInstructionValues(bmb.Instructions("For Lock Side")) = "Yes" Then
                BP.Description = BP.Description & " For Lock Side"
                AddNewPartInstruction(BP, "For Lock Side", "Yes")
            End If

            ' The later checks override the earlier ones, so a value containing "Dual" wins over
            ' "Single", which wins over "None". If none of them match, strOperatorPreps stays
            ' empty and a hinge value yields text such as ", Hinge Left".
            If strPartNeeded = "4205" And GetInstructionValues(bmb.Instructions("Prep for Operator")).Length > 0 Then
                strOperatorPreps = ""
                If GetInstructionValues(bmb.Instructions("Prep for Operator")) = "None" Then
                    strOperatorPreps = "No Operator Prep"
                End If
                If GetInstructionValues(bmb.Instructions("Prep for Operator")).Contains("Single") Then
                    strOperatorPreps = "Prep for Single Arm Operator"
                End If
                If GetInstructionValues(bmb.Instructions("Prep for Operator")).Contains("Dual") Then
                    strOperatorPreps = "Prep for Dual Arm Operator"
                End If
                strSingleDoorHinge = GetInstructionValues(bmb.Instructions("Unit Hinging"))
                If strSingleDoorHinge.Length > 0 Then
                    strOperatorPreps = strOperatorPreps & ", Hinge " & strSingleDoorHinge
                End If
                AddNewPartInstruction(BP, "Operator Prep", strOperatorPreps)
            End If

            ' Notch lengths are added when a Notch Length instruction exists, using its numeric
            ' value. They are also added when "Notch Nosing Ends" is "No", using 0. Both ends
            ' always receive the same length.
            dNotchLength = 0
            bAddNotchLength = False
            If Not bmb.Instructions("Notch Length") Is Nothing Then
                dNotchLength = GetInstructionValues_Numeric(bmb.Instructions("Notch Length"))
                bAddNotchLength = True
            Else
                If GetInstructionValues(bmb.Instructions("Notch Nosing Ends")) = "No" Then
                    bAddNotchLength = True
                End If
            End If

            If bAddNotchLength = True Then
                AddNewPartInstruction(BP, "Notch Length 1", dNotchLength)
                AddNewPartInstruction(BP, "Notch Length 2", dNotchLength)
            End If

            If dPlaneDownToFaceDimension > 0 Then
                AddNewPartInstruction(BP, "Face Width", dPlaneDownToFaceDimension)
            End If

            ' The prefix is applied after all the suffixes, so a description reads as profile
            ' value and inch mark, then number-description, then the orientation and prep
            ' suffixes.
            If strPartProfileValue.Length > 0 Then
                BP.Description = strPartProfileValue & Chr(34) & " " & BP.Description
            End If
            ' Glazing bead ends are cut at 45 degrees on both ends when mitered, and at 90 degrees
            ' on both ends otherwise.
            If strProfileAndFinItem = "Glazing Bead" Then
                Dim miterdEnds As String = GetInstructionValues(bmb.Instructions("Mitered Ends"))
                If miterdEnds = "Yes" Then
                    AddNewPartInstruction(BP, "Cut Angle 1", 45)
                    AddNewPartInstruction(BP, "Cut Angle 2", 45)
                Else
                    AddNewPartInstruction(BP, "Cut Angle 1", 90)
                    AddNewPartInstruction(BP, "Cut Angle 2", 90)
                End If

            End If
            ' Interior and exterior species both take the same material value. Cut Length and its
            ' rounded form both take the raw length string.
            AddNewPartInstruction(BP, "Part Type", strPartType)
            AddNewPartInstruction(BP, "Profile", strPartNeeded)
            AddNewPartInstruction(BP, "Interior Species", strDW_Material)
            AddNewPartInstruction(BP, "Exterior Species", strDW_Material)
            AddNewPartInstruction(BP, "Cut Length", strCutLength)
            AddNewPartInstruction(BP, "Cut Length (Rounded)", strCutLength)
            AddNewPartInstruction(BP, "Part Class", "Wood Part")
            AddNewPartInstruction(BP, "Part Width", strProfileWidth)
            AddNewPartInstruction(BP, "Part Thickness", strProfileDimension)
            AddNewPartInstruction(BP, "Finish Type", strInstruction)
            AddNewPartInstruction(BP, "Color", strDW_Color)
            AddNewPartInstruction(BP, "Quantity", QuantityBOM)
            ' Bar Location carries the "Location" answer and is added only for part types
            ' containing "PDL".
            If strBeadHolder.Length > 0 And strPartType.Contains("PDL") Then
                AddNewPartInstruction(BP, "Bar Location", strBeadHolder)
            End If
            If strNotchNosing = "Yes" Then
                AddNewPartInstruction(BP, "Radius", "Yes") 'THIS SHOULD BE ADDED TO ALL FINISHED PARTS EXPLODED TO CUTSTOCKS
            End If
            bmb.Parts.Add(BP)

            BP2 = Nothing
            ' The second part of a split pair gets the shared core instructions only. It gets no
            ' notch, face width, cut angle, prep, orientation instruction or radius marker. Its
            ' description uses the part category rather than the custom description and has no
            ' profile prefix.
            If strPartNeeded2.Length > 0 Then
                BP2 = New MultilevelBomPart(strPartNeeded2, QuantityBOM)
                BP2.Description = strPartNeeded2 & "-" & strProfileAndFinItem
                If strLocation.Length > 0 Then
                    BP2.Description = BP2.Description & " " & strLocation
                ElseIf strProfileValue.Contains("SILL") Then
                    BP2.Description = BP2.Description & " Sill"
                End If
                AddNewPartInstruction(BP2, "Part Type", strPartType)
                AddNewPartInstruction(BP2, "Profile", strPartNeeded2)
                AddNewPartInstruction(BP2, "Interior Species", strDW_Material)
                AddNewPartInstruction(BP2, "Exterior Species", strDW_Material)
                AddNewPartInstruction(BP2, "Cut Length", strCutLength)
                AddNewPartInstruction(BP2, "Cut Length (Rounded)", strCutLength)
                AddNewPartInstruction(BP2, "Part Class", "Wood Part")
                AddNewPartInstruction(BP2, "Part Width", strProfileWidth)
                AddNewPartInstruction(BP2, "Part Thickness", strProfileDimension)
                AddNewPartInstruction(BP2, "Finish Type", strInstruction)
                AddNewPartInstruction(BP2, "Color", strDW_Color)
                AddNewPartInstruction(BP2, "Quantity", QuantityBOM)
                bmb.Parts.Add(BP2)
            End If

            ' A glazing bead holder sub-assembly is built only when "Include Bead Holder" is "Yes"
            ' and the part number is in this list. The 4417 branch is checked only when that
            ' answer is not "Yes". Both sub-assemblies are added to bmb before their parts are
            ' created, so the lookup fills a sub-assembly that is already attached.
            If strCutAngle = "Yes" Then
                Select Case strPartNeeded
                    Case "6316", "6318", "6320", "6321", "6322", "6323", "6324", "6325", "6326", "6327", "6328", "6329", "6330", "6331", "6332", "6333", "6334", "6335", "6336", "6337", "6338", "6339", "6340", "6341", "6342", "6345"
                        Dim SectionBom As New MultilevelBom("Glazing Bead Holder", 1)
                        bmb.Add(SectionBom)
                        strPartDescription = BOM_CreatePartDescription("Glazing Bead Holder", "", "", "", True)
                        colBOMInstructions = New MultilevelBomInstructionList
                        colBOMInstructions.Add(New MultilevelBomInstruction("Cut Length", strCutLength))
                        colBOMInstructions.Add(New MultilevelBomInstruction("Cut Length (Rounded)", strCutLength))
                        CreatePartByLookup(SectionBom, "Vinyl Component", "B5248", "B5248", strPartDescription, QuantityBOM, "", "Glazing Bead Holder", "", colBOMInstructions, Nothing)
                End Select
            ElseIf strPartNeeded = "4417" Then
                Dim SectionBom As New MultilevelBom("Stop Holder", 1)
                bmb.Add(SectionBom)
                colBOMInstructions = New MultilevelBomInstructionList
                ' The cut length string must be numeric here, because it is converted to Single
                ' implicitly. Two holders are always used. Beyond a length of 2 × 1.8125 + 13.625
                ' = 17.25, one holder is added per extra 13.625-inch section. For example, a
                ' length of 40 gives ceiling((40 − 3.625) / 13.625) − 1 = 3 − 1 = 2 extra holders,
                ' so 4 in total.
                dCutLength = strCutLength
                dAdjDimForCpl = 1.625
                dMargin = 1 + dAdjDimForCpl / 2
                dSectionWidth = 12 + dAdjDimForCpl
                dNumSections = 2
                If dCutLength > ((dMargin * 2) + dSectionWidth) Then
                    dNumSections = dNumSections + (Math.Ceiling((dCutLength - (dMargin * 2)) / dSectionWidth) - 1)
                End If
                colBOMInstructions.Add(New MultilevelBomInstruction("Cut Length", 1.625))
                colBOMInstructions.Add(New MultilevelBomInstruction("Cut Length (Rounded)", 1.625))
                colBOMInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                CreatePartByLookup(SectionBom, "Vinyl Component", "B5337", "5172730", "Stop Holder", dNumSections, "", "Stop Holder", "", colBOMInstructions, Nothing)
            End If

            'Change all "species" instruction values based off of what the current finish is
            FSC_ChangeAllSpeciesInstructionValues(Common)

            ' The loops below walk whatever sub-assemblies bmb holds after these two calls.
            AddFinishedCutstockLumberAssembliesAndParts(Common, RootWindow, bmb)

            For Each b As MultilevelBom In bmb
                For Each PartWithBoardfeet As MultilevelBomPart In b.Parts
                    Dim CurrentBOMProfile As String = GetInstructionValues(PartWithBoardfeet.Instructions("Part Type"))

                    ' Where a part's description still contains the part category but not that
                    ' part's own Part Type value, the category text is replaced by the Part Type.
                    ' For example, "4056-Casing" would become "4056-" followed by that part's
                    ' type.
                    If strProfileAndFinItem <> "" And PartWithBoardfeet.Description.Contains(strProfileAndFinItem) And PartWithBoardfeet.Description.Contains(CurrentBOMProfile) = False Then
                        PartWithBoardfeet.Description = PartWithBoardfeet.Description.Replace(strProfileAndFinItem, CurrentBOMProfile)
                    End If
                Next
            Next


            For Each PartWithBoardFeet As MultilevelBom In bmb
                For Each Part As MultilevelBomPart In PartWithBoardFeet.Parts
                    Dim PartClass As String = GetInstructionValues(Part.Instructions.Item("Part Class"))
                    ' Each vinyl part is looked up through a one-item list. The library function
                    ' is then run with that part's sub-assembly, so a sub-assembly holding two
                    ' vinyl parts triggers the call twice.
                    If PartClass = "Vinyl Component" Then
                        Dim parts As New MultilevelBomPartList
                        parts.Add(Part)
                        LookupTrackpointValue_LinealPurchasedPartID(Common, parts)
                        Dim args As Object() = {RootWindow, PartWithBoardFeet}
                        LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "Add_1196W_VinylFabricationPartsList", args)
                    End If
                Next
            Next




            ' These markers are added to BP and BP2 directly, just before AFilterBOMAssemblies
            ' runs on bmb.
            AddNewPartInstruction(BP, "RemoveAssembly", "N/A")
            If Not BP2 Is Nothing Then
                AddNewPartInstruction(BP2, "RemoveAssembly", "N/A")
            End If

            AFilterBOMAssemblies(bmb)

            If bmb.Count <> 0 Then
                Dim tbmb As MultilevelBom
                ' tbmb is the first sub-assembly of bmb after filtering. The radius routes, the
                ' PDL instructions and the bead cutting all apply to it alone.
                tbmb = bmb.Item(0)
                If strNotchNosing = "Yes" Then
                    'RADIUS ASSEMBLY ROUTE
                    BOM_AddRouteCodes(tbmb.Routing, "Bradedor Radius and Direct Set Assembly", 89, 0, 0)
                    AddNewAssembyInstruction(tbmb, "Leadtime Bradedor Radius and Direct Set Assembly", 2)

                    'RADIUS SUB ASSEMBLY ROUTE
                    BOM_AddRouteCodes(tbmb.Routing, "Bradedor Radius and Direct Set Sub Assembly", 127, 0, 0)
                    AddNewAssembyInstruction(tbmb, "Leadtime Bradedor Radius and Direct Set Sub Assembly", 3)
                End If
                ' VB array bounds are inclusive, so leadTimeArgs has four slots, 0 through 3. Slot
                ' 3 is refilled for each workstation.
                Dim leadTimeArgs(3) As Object
                leadTimeArgs(0) = Common
                leadTimeArgs(1) = Common.Windows(0)
                leadTimeArgs(2) = bmb
                For Each workstation As TormeVex.Scheduling.Workstation In bmb.Routing
                    leadTimeArgs(3) = workstation.Description
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddLeadTimeRoutingInstructionsToAssemblies", leadTimeArgs)
                    ' This copy runs after the library call for each workstation. A "Part Lead
                    ' Time (Days)" answer therefore replaces the value of an existing "Leadtime
                    ' <workstation name>" instruction. Nothing is created when either instruction
                    ' is absent.
                    If Not bmb.Instructions("Part Lead Time (Days)") Is Nothing Then
                        If Not bmb.Instructions("Leadtime " & workstation.Name) Is Nothing Then
                            bmb.Instructions("Leadtime " & workstation.Name).Value = bmb.Instructions("Part Lead Time (Days)").Value
                        End If
                    End If
                Next


                'ADD NO IP ROUTE CODE BASED ON BEAD FINISH
                If BOM_CheckRouteCodeExist(tbmb, "Bradedor PDL") Or ((strProfileValue.ToUpper.Contains("FORGENT") And strProfileValue.ToUpper.Contains("PDL"))) Then
                    For Each bp3 As MultilevelBomPart In tbmb.Parts
                        Select Case bp3.Instructions.Item("Profile").Value
                            Case "B8807", "B8803", "B8804"
                                'DO NOTHING
                            Case Else
                                ' The PDL cut-parts-list instruction is added only for profiles
                                ' other than the three listed, and never for a FORGENT PDL
                                ' profile. It can therefore appear only when the route code
                                ' triggered the block.
                                If strProfileValue.ToUpper.Contains("FORGENT") And strProfileValue.ToUpper.Contains("PDL") Then
                                    'DO NOTHING
                                Else
                                    AddNewPartInstruction(bp3, "1168W - PDL Cut Parts List", "Wood Interior")
                                End If

                        End Select

                        'ADD COPE ANGLE INSTRUCTIONS FOR SASH TO SASH PROFILES
                        Dim strCopeAngle1 As String
                        strCopeAngle1 = "90"
                        Dim strCopeAngle2 As String
                        strCopeAngle2 = "90"
                        Dim strCopedEnds As String
                        strCopedEnds = GetInstructionValues(bmb.Instructions("Coped Ends"))
                        Dim strGlazingBead As String
                        strGlazingBead = GetInstructionValues(bmb.Instructions("Glazing Bead"))
                        ' Cope angles default to 90 degrees. A bar-to-bar cope uses 45 degrees on
                        ' both ends for bevel, ovolo or FORGENT profiles. A bar-to-sash cope sets
                        ' end 1 from the profile and end 2 from a Beveled or Ovolo glazing bead. A
                        ' sash-to-sash cope sets both ends from the glazing bead alone.
                        Select Case strCopedEnds
                            Case "Bar to Bar Cope"
                                If strProfileValue.ToUpper.Contains("BEVEL") Or strProfileValue.ToUpper.Contains("OVOLO") Or strProfileValue.ToUpper.Contains("FORGENT") Then
                                    strCopeAngle1 = "45"
                                    strCopeAngle2 = "45"
                                End If
                            Case "Bar to Sash Cope"
                                If strProfileValue.ToUpper.Contains("BEVEL") Or strProfileValue.ToUpper.Contains("OVOLO") Or strProfileValue.ToUpper.Contains("FORGENT") Then
                                    strCopeAngle1 = "45"
                                End If
                                If strGlazingBead = "Beveled" Or strGlazingBead = "Ovolo" Then
                                    strCopeAngle2 = "45"
                                End If
                            Case "Sash to Sash Cope"
                                If strGlazingBead = "Beveled" Or strGlazingBead = "Ovolo" Then
                                    strCopeAngle1 = "45"
                                    strCopeAngle2 = "45"
                                End If
                        End Select

                        AddNewPartInstruction(bp3, "Cope Angle 1", strCopeAngle1)
                        AddNewPartInstruction(bp3, "Cope Angle 2", strCopeAngle2)
                        AddNewPartInstruction(bp3, "Bar Location", "Interior")  'ADDED DUMMY VALUE TO PREVENT WOOD PARTS FROM BEING SET WASTE
                        AddNewPartInstruction(bp3, "Part Orientation", "Interior")  'ADDED DUMMY VALUE TO PREVENT WOOD PARTS FROM BEING SET WASTE
                    Next

                    ' Color and material instructions go on tbmb, with the exterior material fixed
                    ' as "Aluminum". The drawing and location overrides that follow go on bmb
                    ' instead.
                    AddNewAssembyInstruction(tbmb, "DW_ColorFinish_Interior", strDW_ColorFinish)
                    AddNewAssembyInstruction(tbmb, "DW_Material_Interior", strDW_Material)
                    AddNewAssembyInstruction(tbmb, "DW_Color_Exterior", strDW_Color)
                    AddNewAssembyInstruction(tbmb, "DW_Material_Exterior", "Aluminum")
                    'ADDED TO OVERWRITE THE DRAWING NUMBER USED IN TRACKIT
                    AddNewAssembyInstruction(bmb, "Drawing# (Applied to Each Selected Unit)", "N/A")
                    AddNewAssembyInstruction(bmb, "Glass Drawing# (Applied to Each Selected Unit)", "N/A")
                    AddNewAssembyInstruction(bmb, "Unit Drawing# (Applied to Each Selected Unit)", "N/A")
                    AddNewAssembyInstruction(bmb, "Unit Location ID", "N/A")
                    AddNewAssembyInstruction(bmb, "Unit Drawing# (Applied to Each Selected Unit)", "N/A")
                    AddNewAssembyInstruction(tbmb, "PDL Bar Count Exterior", QuantityBOM)

                End If

                ' This check is case-sensitive and requires FORGENT at the very start of the
                ' profile. The PDL checks above match it anywhere in the text, in any letter case.
                Dim bFTUseReportAsOrderBase As Boolean = False
                If strProfileValue.StartsWith("FORGENT") Then
                    bFTUseReportAsOrderBase = True
                End If

                ' Non-FORGENT parts get the 1016W label, the paint-shop and bead-cutting library
                ' functions, and the standard packaging. FORGENT parts get the 1025M, 1070M and
                ' 1016M instructions, the route code, and vinyl packaging. They run the paint-shop
                ' function only when the finish is neither "Primed Latex" nor "Unfinished".
                If bFTUseReportAsOrderBase = False Then
                    AddNewAssembyInstruction(cmbl, "1016W - Shipping Label", "Loose Components Parts")

                    Dim Osummtwo As Object() = {Common}
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddBradedorPaintShopRoutingsAndInstructions", Osummtwo)

                    Dim args As Object() = {Common, RootWindow, tbmb}
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "BradedorBeadCutting_AddRoutingsAndReportInstructions", args)

                    AddComponentPartPackagingScheduleAndRoutings(Common, Common)
                Else
                    AddNewAssembyInstruction(cmbl, "1025M - Shipping Schedule", "Other Milenix Part")
                    AddNewAssembyInstruction(cmbl, "1070M - Quality Assurance Schedule", "Other Milenix Part")
                    AddNewAssembyInstruction(cmbl, "1016M - Shipping Label", "Loose Components Parts")
                    Dim rtng As ArrayList
                    rtng = tbmb.Routing
                    ' Forgent profiles get this route plus the vinyl packaging in place of the
                    ' Bradedor bead cutting and packaging steps.
                    Const nIPRoute As Integer = 182
                    BOM_AddRouteCodes(rtng, "Manawa Loose 2", nIPRoute, 0, 0)

                    AddComponentPartPackagingScheduleAndRoutings_Vinyl(Common)

                    Dim args As Object() = {Common}
                    Dim strFinInstruct As String = CommonConstants.GetQuestionCurrentBackEndValue(RootWindow, "Component Parts", "Finish Type", True, "")
                    If strFinInstruct <> "Primed Latex" And strFinInstruct <> "Unfinished" Then
                        LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddBradedorPaintShopRoutingsAndInstructions", args)
                    End If

                End If

            End If

        End If

        'This call to "SortAssemblyInstructions" will sort all instructions on the root BOM
        If Common.MultiLevelBOM.Count > 0 Then
            SortAssemblyInstructions(Common, Common.MultiLevelBOM(0))
        End If

        ' The window's BOM, each of its sub-assemblies and each of their parts' instruction lists
        ' are sorted. This happens after every instruction above has been added, so nothing added
        ' earlier stays out of order.
        If Not Common.Windows(0) Is Nothing AndAlso Common.Windows(0).MultiLevelBOM.Count > 0 Then
            SortAssemblyInstructions(Common, Common.Windows(0).MultiLevelBOM(0))
            For Each b As MultilevelBom In Common.Windows(0).MultiLevelBOM(0)
                'This call to "SortAssemblyInstructions" will sort all instructions on the SO BOM
                SortAssemblyInstructions(Common, b)
                For Each p As MultilevelBomPart In b.Parts
                    p.Instructions.Sort()
                Next
            Next
        End If


        ' The work-order type is added to cmbl after the sort of the order-level BOM, followed by
        ' the work-order description and unfinished-part calls.
        AddNewAssembyInstruction(cmbl, "Work Order Type", "Wood Part")

        WorkOrderDescriptions(Common, Common)
        AddUnfinshedPartInstruction(Common)

    End Sub

End Class
