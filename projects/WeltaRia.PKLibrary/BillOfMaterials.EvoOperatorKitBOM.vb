' Builds the multilevel bill of materials for an operator kit order. It copies the unit's question
' answers into assembly instructions and collects parts flagged "Evo Operator Kit" into a kit
' sub-assembly. It then prunes emptied sub-assemblies and adds routing lead-time, packaging and
' work-order instructions. AddNewAssembyInstruction and AddNewPartInstruction are the shared
' writers: numeric dimension values also get a companion instruction rounded up to the next 1/64
' inch. The filter methods walk assembly trees backward and remove children that have no
' sub-assemblies left and carry a RemoveAssembly instruction, so that mark must be added before
' filtering. Every method edits Common's and the windows' MultiLevelBOM collections in place.
Option Strict Off
Imports System.Data.SqlClient
Imports System.Collections
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports System.Text.RegularExpressions
Partial Public Class [BillOfMaterials]

    Inherits GeneratedScript_BillOfMaterials

#Region "Accessory Dependent Functions Evo Window"

#Region "Evo Operator"


    ''' <summary>
    ''' Picks the unit type, diverts parts-only orders, and otherwise builds the full kit BOM on the
    ''' first window's first assembly. It finishes with work-order instructions on the common BOM
    ''' and on every non-empty additional line.
    ''' </summary>
    Private Sub EvoOperatorKitBOM(ByVal Common As VSACommon)

        ' Starts empty; if neither the backend lookup nor the replacement item yields a value,
        ' neither parts-only value matches and the full kit path runs.
        Dim strControlType As String = ""

        'Changed this back to the backend value of the unit type 3/20/2018
        'Modify updated 10/18/2017 to return the Front End display name, instead of the backend value when calling the GetQuestionCurrentBackEndValue function.
        'This is due to calls to LOOSE_EvoOperatorCheck not working if we return the backend 'Operator' value instead of 'Evo Operator'.
        'This return value is also used to reference the Loose Component table for the Loose Reference Mac-Pac Line.
        'NOTE: If we want to return the Storefront approved value for this instruction we will have to create a new Code Table that references the Mac-Pac
        'reference line for the correct Loose Reference Mac-Pac Line to use.

        strControlType = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Unit Type", True, "")

        ' The replacement item overrides the unit type only when the unit is field service and the
        ' replacement answer is non-empty; otherwise the Unit Type backend value stands.
        Dim bFieldService As Boolean = CSSharedFunctions.CC_IsFieldService(Common.Windows(0))
        Dim strFINReplacementItemName As String = ""
        strFINReplacementItemName = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Replacement Item", True, "")

        'CR-024428 For Field Service we are getting the Unit Type value from the replacement item question
        'instead of the original value of the Unit Type question.
        If bFieldService = True And strFINReplacementItemName <> "" Then
            strControlType = strFINReplacementItemName
        End If



        ' Parts-only orders go to the wood part BOM and return before the Common Instructions
        ' assembly is created, so none of the instructions below are written for them.
        If strControlType = "Parts Only" Or strControlType = "Parts" Then
            OtherMilenixPartBOM_Wood(Common)
            Exit Sub
        End If


        'Common Instructions
        Dim oCommonInstructions As New MultilevelBom("Common Instructions", 1)
        ' This assembly is added to Common.MultiLevelBOM below, yet the Shipping Label, Releasing
        ' View and Work Order Type instructions are written to this same object later in the
        ' method.
        oCommonInstructions.Description = "Common Instructions"
        AddNewAssembyInstruction(oCommonInstructions, "Assembly Description", "Common Instructions")
        AddNewAssembyInstruction(oCommonInstructions, "Production Line", "Loose Components Parts")
        AddNewAssembyInstruction(oCommonInstructions, "Mac-Pac Order Base Line Number", "N/A")
        ' An empty category code adds nothing, because AddNewAssembyInstruction ignores empty
        ' values.
        AddNewAssembyInstruction(oCommonInstructions, "Container Type", Common.CategoryCode)
        AddNewAssembyInstruction(oCommonInstructions, "Loose", "Order Loose")
        Common.MultiLevelBOM.Add(oCommonInstructions)


        Dim oWindow As AWindow = Nothing

        If Not Common.Windows(0) Is Nothing Then
            oWindow = Common.Windows(0)
        End If

        ' Only a present first window gets question, kit, routing and packaging instructions;
        ' without one, the method goes straight to the work-order and additional-line steps.
        If Not (oWindow Is Nothing) Then


            ' All answers and the kit go into the window's first assembly, so the window must
            ' already have at least one MultiLevelBOM entry.
            Dim oAssembly As MultilevelBom = Common.Windows(0).MultiLevelBOM(0)
            For Each qg As QuestionGroup In Common.Windows(0).QuestionGroups
                For Each q As Question In qg.Questions.VisibleQuestions
                    ' The checks run in order: an answered visible question writes its answer's
                    ' display name, a visible text question writes its string, and a visible
                    ' numeric question writes its number. A numeric question also writes a
                    ' fractional companion unless its name contains "(Days)".
                    If Not q.CurrentAnswer Is Nothing And q.Visible Then
                        AddNewAssembyInstruction(oAssembly, q.DisplayName, q.CurrentAnswer.DisplayName)
                    ElseIf (q.Visible And q.QuestionType = QuestionTypes.Text) Then
                        AddNewAssembyInstruction(oAssembly, q.DisplayName, q.CurrentStringValue)
                    ElseIf q.Visible And q.QuestionType = QuestionTypes.Numeric Then
                        AddNewAssembyInstruction(oAssembly, q.DisplayName, q.CurrentFloatValue)
                        If IsNumeric(q.CurrentFloatValue) And Not q.DisplayName.Contains("(Days)") Then
                            ' Rounds up to a multiple of 0.015625 (1/64 inch): 36.3 becomes
                            ' 36.3125, that is 36 5/16, followed by an inch mark. The write below
                            ' goes under the same "(Fractional Inches)" name that
                            ' AddNewAssembyInstruction may already have created, so it replaces
                            ' that value.
                            Dim strFracQuestionInches As String = GeneralMath.ConvertDecimalToFraction(q.CurrentFloatValue, 0.015625, GeneralMath.RoundDirection.Up) & """"
                            'Adding Frac option fo cut 10-12-2014 task#196647-->
                            AddNewAssembyInstruction(oAssembly, q.DisplayName & " (Fractional Inches)", strFracQuestionInches)
                        End If
                    End If
                Next
            Next
            ' Flat stock louver sub-units scan all questions, not only visible ones. Groups other
            ' than "Internal Use" still require Visible, while Internal Use answers are written
            ' even when hidden.
            For Each oSubUnit As AWindow In Common.Windows(0).SubUnits.GetByType(SubUnitTypes.FlatStockLouver)
                For Each qg As QuestionGroup In oSubUnit.QuestionGroups
                    For Each q As Question In qg.Questions
                        If qg.BackendName <> "Internal Use" Then
                            If Not q.CurrentAnswer Is Nothing And q.Visible Then
                                AddNewAssembyInstruction(oAssembly, q.DisplayName, q.CurrentAnswer.DisplayName)
                            ElseIf (q.Visible And q.QuestionType = QuestionTypes.Text) Then
                                AddNewAssembyInstruction(oAssembly, q.DisplayName, q.CurrentStringValue)
                            ElseIf q.Visible And q.QuestionType = QuestionTypes.Numeric Then
                                AddNewAssembyInstruction(oAssembly, q.DisplayName, q.CurrentFloatValue)
                                If IsNumeric(q.CurrentFloatValue) And Not q.DisplayName.Contains("(Days)") Then
                                    Dim strFracQuestionInches As String = GeneralMath.ConvertDecimalToFraction(q.CurrentFloatValue, 0.015625, GeneralMath.RoundDirection.Up) & """"
                                    'Adding Frac option fo cut 10-12-2014 task#196647-->
                                    AddNewAssembyInstruction(oAssembly, q.DisplayName & " (Fractional Inches)", strFracQuestionInches)
                                End If
                            End If
                        Else
                            If qg.BackendName = "Internal Use" Then

                                ' In the Internal Use group, empty text answers are skipped, and
                                ' numeric answers always get a fractional companion, even for
                                ' "(Days)" names.
                                If Not q.CurrentAnswer Is Nothing Then
                                    AddNewAssembyInstruction(oAssembly, q.DisplayName, q.CurrentAnswer.DisplayName)
                                ElseIf q.QuestionType = QuestionTypes.Text Then
                                    Dim strDDName As String = q.DisplayName
                                    If q.CurrentStringValue <> "" Then
                                        AddNewAssembyInstruction(oAssembly, q.DisplayName, q.CurrentStringValue)
                                    End If

                                ElseIf q.QuestionType = QuestionTypes.Numeric Then
                                    AddNewAssembyInstruction(oAssembly, q.DisplayName, q.CurrentFloatValue)
                                    If IsNumeric(q.CurrentFloatValue) Then
                                        Dim strFracQuestionInches As String = GeneralMath.ConvertDecimalToFraction(q.CurrentFloatValue, 0.015625, GeneralMath.RoundDirection.Up) & """"
                                        'Adding Frac option fo cut 10-12-2014 task#196647-->
                                        AddNewAssembyInstruction(oAssembly, q.DisplayName & " (Fractional Inches)", strFracQuestionInches)
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' These fixed values label the assembly; they overwrite any question that happened to
            ' use the same display name.
            AddNewAssembyInstruction(oAssembly, "Product", "Wood Part")
            AddNewAssembyInstruction(oAssembly, "Work Center", "Loose Component Parts")
            AddNewAssembyInstruction(oAssembly, "Series", Common.Windows(0).SeriesName.ToString())
            AddNewAssembyInstruction(oAssembly, "Product Sequence", "Shipping")


            'Evo Operator Kit - 1 piece
            Dim oEvoKit As New MultilevelBom("Evo Operator Kit", 1)
            ' The window and assembly go to the library's Hardware_Casement function by class and
            ' method name. It runs before the collection loop, so any parts it leaves in
            ' oAssembly's sub-assemblies are seen there.
            Dim oParams(1) As Object
            oParams(0) = oWindow
            oParams(1) = oAssembly
            LibraryObject.RunPKLibraryClassFunction(1025, _
                                                    "BillOfMaterials_Hardware_Misc", _
                                                    "Hardware_Casement", oParams)

            'Adding Remove Assembly Instruction

            Dim RemoveInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")

            ' Each sub-assembly of oAssembly is scanned for parts whose "Evo Operator Kit"
            ' instruction reads exactly "True". A missing instruction reads as "", so those parts
            ' are skipped. Matching parts are copied into the kit, and the original parts stay
            ' where they are.
            For Each oPartList As MultilevelBom In oAssembly

                For Each mbopart As MultilevelBomPart In oPartList.Parts
                    If GetInstructionValues(mbopart.Instructions("Evo Operator Kit")) = "True" Then
                        Dim oPart As MultilevelBomPart = CopyBOMParts(New MultilevelBomPart, mbopart)
                        oEvoKit.Parts.Add(oPart)
                    End If
                Next
                ' Every scanned sub-assembly gets the same RemoveAssembly instruction object. That
                ' mark lets AFilterUnitBOMAssemblies drop the sub-assembly once it has no
                ' sub-assemblies of its own.
                oPartList.Instructions.Add(RemoveInstruction)
            Next

            'NOTE: When Eng. Supplied cutstock finished lumber is allowed, this method below will need updated.
            '       Call the BFilterBOMPartListAssembliesOnly method first the went to the AddFinishedCutstockLumberAssembliesAndParts where needed after
            '       the AddFinishedCutstockLumberAssembliesAndParts, the BFilterBOMPartListAssembliesOnly method is called next, not first.
            AddFinishedCutstockLumberAssembliesAndParts(Common, oWindow, oEvoKit)

            ' Pruning runs before oEvoKit is added to oAssembly, so the filter never walks the
            ' kit. The kit also never carries the RemoveAssembly mark.
            FilterMultiLevelBOMPartList(oEvoKit.Parts)
            AFilterUnitBOMAssemblies(oWindow)
            ''This is for Windows Batch Wrap.
            oAssembly.Add(oEvoKit)

            ' With Option Strict Off the count converts to Boolean, so any nonzero count enters
            ' the routing and packaging block.
            If oAssembly.Count Then
                Dim oCommonAssembyBOM As MultilevelBom = oAssembly(0)

                ' The params array is reused for each workstation, and only the description slot
                ' changes per call.
                Dim oRoutings As ArrayList = oAssembly.Routing
                Dim params(3) As Object
                params(0) = Common
                params(1) = Common.Windows(0)
                params(2) = oAssembly
                For Each oRouting As TormeVex.Scheduling.Workstation In oRoutings
                    params(3) = oRouting.Description
                    LibraryObject.RunPKLibraryClassFunction(1029, _
                     "BillOfMaterials_Routings_AssemblyInstructions", _
                     "AddLeadTimeRoutingInstructionsToAssemblies", _
                     params)
                    ' The instruction is looked up by routing Name, while the library call above
                    ' gets the Description. For a routing named "Saw", "Leadtime Saw" takes the
                    ' value of "Part Lead Time (Days)" only when both instructions exist on
                    ' oAssembly.
                    If Not oAssembly.Instructions("Part Lead Time (Days)") Is Nothing AndAlso Not oAssembly.Instructions("Leadtime " & oRouting.Name) Is Nothing Then

                        Dim it As MultilevelBomInstruction = oAssembly.Instructions("Leadtime " & oRouting.Name)
                        it.Value = oAssembly.Instructions("Part Lead Time (Days)").Value

                    End If
                Next

                'Add output for the Shipping Label, since we are now using the Batch Label newer on 1016W - Shipping Labels. 07/16/12
                AddNewAssembyInstruction(oCommonInstructions, "1016W - Shipping Label", "Loose Components Parts")

                ' This call takes only Common in its parameter array, unlike the lead-time call,
                ' which also passes the window, the assembly and the routing description.
                Dim paramsRoutingsInstructions(0) As Object
                paramsRoutingsInstructions(0) = Common

                LibraryObject.RunPKLibraryClassFunction(1029, _
                    "BillOfMaterials_Routings_AssemblyInstructions", _
                    "AddBradedorPaintShopRoutingsAndInstructions", _
                    paramsRoutingsInstructions)


                AddComponentPartPackagingScheduleAndRoutings(Common, Common)

                'Add output for the Shipping Label, since we are now using the Releasing View later on 2070W - Packaging. 07/16/12
                'This instruction now needs to be placed in the Loose Components Common Instructions because it is already used for 1016W - Shipping Label, and using it
                'on the other BOMS would generate two labels. The original Packaging Schedule sets the Releasing View. 08/09/12
                AddNewAssembyInstruction(oCommonInstructions, "Releasing View", "2070W - Packaging")

            End If
        End If


        ' we don't have buck
        AddNewAssembyInstruction(oCommonInstructions, "Work Order Type", "Evo Operator Kit Hardware")
        ' Runs after Work Order Type has been set on the common instructions.
        WorkOrderDescriptions(Common, Common)

        AddUnfinshedPartInstruction(Common)

        ' Additional lines are built here first, so the loop below can tag the BOMs this step
        ' creates.
        AdditionalLinesBOM(Common)

        For Each oWindowSet As WeltaRia.Windowset In Common.WindowSets

            ' An additional line is tagged only when its MultiLevelBOM has at least one entry, and
            ' only that first entry receives the Work Order Type and Releasing View.
            For i As Integer = 0 To oWindowSet.ParentWindowGroup.AdditionalLines.Count - 1
                If oWindowSet.ParentWindowGroup.AdditionalLines(i).MultiLevelBOM.Count > 0 Then
                    'This instruction needs to be placed in the Loose Components Common Instructions because it is already used for 1016W - Shipping Label, and using it
                    'on the other BOMS would generate two labels. The original Packaging Schedule sets the Releasing View. 08/09/12

                    AddNewAssembyInstruction(oWindowSet.ParentWindowGroup.AdditionalLines(i).MultiLevelBOM(0), "Work Order Type", "Evo Operator Kit Wood Covers")
                    AddNewAssembyInstruction(oWindowSet.ParentWindowGroup.AdditionalLines(i).MultiLevelBOM(0), "Releasing View", "2091W - Bundling")
                    WorkOrderDescriptions(oWindowSet.ParentWindowGroup.AdditionalLines(i), Common)
                End If
            Next

        Next
    End Sub

    ''' <summary>
    ''' Adds a placeholder "Profile Description" instruction to every part that has a "Profile"
    ''' instruction. It covers parts on Common's top-level assemblies and parts on the child
    ''' assemblies of each window's assemblies.
    ''' </summary>
    Private Sub CreateProfileDescriptionInstruction(ByVal common As WeltaRia.VSACommon)
        For iIndex As Integer = 0 To common.MultiLevelBOM.Count - 1

            Dim oMultiLevelBom As MultilevelBom = common.MultiLevelBOM(iIndex)

            For Each oPart As MultilevelBomPart In oMultiLevelBom.Parts


                If Not oPart.Instructions("Profile") Is Nothing Then
                    'This line of code must match exactly in the VB Script because we do a string replace on it at the end.
                    Dim oInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Profile Description", "Coming Soon")
                    oPart.Instructions.Add(oInstruction)
                End If


            Next

        Next

        For Each window As WeltaRia.AWindow In common.Windows

            For iIndex As Integer = 0 To window.MultiLevelBOM.Count - 1
                ' Enumerating a window assembly yields its child assemblies, so parts held
                ' directly on window.MultiLevelBOM(iIndex) are not visited here.
                For Each oMultiLevelBom As MultilevelBom In window.MultiLevelBOM(iIndex)

                    For Each oPart As MultilevelBomPart In oMultiLevelBom.Parts


                        If Not oPart.Instructions("Profile") Is Nothing Then
                            'This line of code must match exactly in the VB Script because we do a string replace on it at the end.
                            Dim oInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Profile Description", "Coming Soon")
                            oPart.Instructions.Add(oInstruction)
                        End If

                    Next

                Next

            Next

        Next
    End Sub

    'Description: This function adds an assembly indruction to an assembly(MultiLevelBOM).
    Private Sub AddNewAssembyInstruction(ByVal oAssembly As MultilevelBom, ByVal strInstructionName As String, ByVal strValue As String)

        ' An empty value never creates or clears an instruction. Any other value inserts the
        ' instruction when it is new and overwrites the existing value otherwise.
        If strValue = "" Then Exit Sub

        If oAssembly.Instructions(strInstructionName) Is Nothing Then
            oAssembly.Instructions.Add(New MultilevelBomInstruction(strInstructionName, strValue))
        Else
            oAssembly.Instructions(strInstructionName).Value = strValue
            If strValue = "-" Then
                Dim bTemp As Boolean = False 'This line was placed for debugging only
            End If
        End If

        ' Numeric values for Width, Height, Length or Thickness names (Quantity excluded) also get
        ' a fractional instruction. That companion's value, for example 36 5/16 with an inch mark,
        ' is not numeric, so this call does not recurse again.
        If IsNumeric(strValue) And (strInstructionName.Contains("Width") Or _
         strInstructionName.Contains("Height") Or strInstructionName.Contains("Length") Or _
         strInstructionName.Contains("Thickness")) And Not strInstructionName.Contains("Quantity") Then
            AddNewFractionalAssemblyInstruction(oAssembly, strInstructionName, CSng(strValue))
        End If


    End Sub

    'Description: This function adds an instruction to a part(MultiLevelBOMPart).
    Private Sub AddNewPartInstruction(ByVal oPart As MultilevelBomPart, ByVal strInstructionName As String, ByVal strValue As String)

        ' Works like the assembly writer, with a wider name list (Location, Feet, Tenon Dimension)
        ' and with "Time " and Quantity names excluded. Purchased door panel, saddle and glass
        ' parts and the BradedorSupply part never get a companion.
        If strValue = "" Then Exit Sub

        If Not oPart.Instructions(strInstructionName) Is Nothing Then


            oPart.Instructions(strInstructionName).Value = strValue
            ' On update, an existing fractional companion is recomputed in place. A companion is
            ' added only when none exists, because AddNewFractionalPartInstruction always adds
            ' rather than updates.
            If IsNumeric(strValue) Then
                'Change - 08/04/2009 - VSA-439 - This should be updated to just call AddNewAssembyInstruction for both
                '   the actual value and the fractional inches value.
                If Not oPart.Instructions(strInstructionName & " (Fractional Inches)") Is Nothing Then


                    Dim strFracQuestionInches As String = GeneralMath.ConvertDecimalToFraction(CSng(strValue), 0.015625, GeneralMath.RoundDirection.Up) & """"

                    ' One leading space is stripped if the converted text starts with one.
                    If strFracQuestionInches.StartsWith(" ") Then
                        strFracQuestionInches = strFracQuestionInches.Remove(0, 1)
                    End If
                    oPart.Instructions(strInstructionName & " (Fractional Inches)").Value = strFracQuestionInches

                Else
                    If oPart.Description = "Purchased Door Panel" Or oPart.Description = "Purchased Door Saddle" Or oPart.Description = "Purchased Door Glass" Or oPart.ID = "DoorUnit-BradedorSupply" Then
                        'Items in the above IF statement are to be ignored.
                    ElseIf IsNumeric(strValue) And (strInstructionName.Contains("Width") Or _
                             strInstructionName.Contains("Height") Or strInstructionName.Contains("Location") Or strInstructionName.Contains("Length") Or _
                             strInstructionName.Contains("Feet") Or strInstructionName.Contains("Thickness") Or strInstructionName.Contains("Tenon Dimension")) And Not strInstructionName.Contains("Time ") And Not strInstructionName.Contains("Quantity") Then
                        AddNewFractionalPartInstruction(oPart, strInstructionName, CSng(strValue))
                    End If
                End If
            End If
        Else
            If oPart.Description.Contains("Glass") Then
                Dim btemp As Boolean = True
            End If
            ' A new instruction is added directly, then the same exclusion and dimension-name
            ' rules decide whether a fractional companion is added.
            oPart.Instructions.Add(New MultilevelBomInstruction(strInstructionName, strValue))
            If oPart.Description = "Purchased Door Panel" Or oPart.Description = "Purchased Door Saddle" Or oPart.Description = "Purchased Door Glass" Or oPart.ID = "DoorUnit-BradedorSupply" Then
                'Items in the above IF statement are to be ignored.
            ElseIf IsNumeric(strValue) And (strInstructionName.Contains("Width") Or _
                     strInstructionName.Contains("Height") Or strInstructionName.Contains("Location") Or strInstructionName.Contains("Length") Or _
                    strInstructionName.Contains("Feet") Or strInstructionName.Contains("Thickness") Or strInstructionName.Contains("Tenon Dimension")) And Not strInstructionName.Contains("Time ") And Not strInstructionName.Contains("Quantity") Then


                AddNewFractionalPartInstruction(oPart, strInstructionName, CSng(strValue))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Assembly companion writer: it goes through AddNewAssembyInstruction, so an existing
    ''' companion is overwritten rather than duplicated.
    ''' </summary>
    Private Sub AddNewFractionalAssemblyInstruction(ByVal oAssembly As MultilevelBom, ByVal strInstructionName As String, ByVal sValue As Single)


        Dim strFracQuestionInches As String = GeneralMath.ConvertDecimalToFraction(sValue, 0.015625, GeneralMath.RoundDirection.Up) & """"

        If strFracQuestionInches.StartsWith(" ") Then
            strFracQuestionInches = strFracQuestionInches.Remove(0, 1)
        End If

        ' Names containing "(In Feet)" swap the inch mark for a foot mark and use the "(Fractional
        ' Feet)" suffix. For example, "Length (In Feet)" at 2.5 becomes "Length (In Feet)
        ' (Fractional Feet)" with the value 2 1/2 and a foot mark.
        If strInstructionName.Contains("(In Feet)") Then
            strFracQuestionInches = strFracQuestionInches.Replace("""", "'")
            AddNewAssembyInstruction(oAssembly, strInstructionName & " (Fractional Feet)", strFracQuestionInches)
        Else
            AddNewAssembyInstruction(oAssembly, strInstructionName & " (Fractional Inches)", strFracQuestionInches)
        End If

    End Sub


    ''' <summary>
    ''' Part companion writer: unlike the assembly version, it always calls Instructions.Add, so
    ''' callers must check first that the companion does not already exist.
    ''' </summary>
    Private Sub AddNewFractionalPartInstruction(ByVal oPart As MultilevelBomPart, ByVal strInstructionName As String, ByVal sValue As Single)


        Dim strFracQuestionInches As String = GeneralMath.ConvertDecimalToFraction(sValue, 0.015625, GeneralMath.RoundDirection.Up) & """"

        If strFracQuestionInches.StartsWith(" ") Then
            strFracQuestionInches = strFracQuestionInches.Remove(0, 1)
        End If

        If strInstructionName.Contains("(In Feet)") Then
            strFracQuestionInches = strFracQuestionInches.Replace("""", "'")
            oPart.Instructions.Add(New MultilevelBomInstruction(strInstructionName & " (Fractional Feet)", strFracQuestionInches))
        Else
            oPart.Instructions.Add(New MultilevelBomInstruction(strInstructionName & " (Fractional Inches)", strFracQuestionInches))
        End If

    End Sub

    'Purpose: Will add an instruction to all subassemblies of common bom.
    Private Sub AddAssembyInstructionToAllSubassemblies(ByVal oAssembly As MultilevelBom, ByVal oInstruction As MultilevelBomInstruction)

        ' Copies the instruction down the tree, but only through sub-assemblies that lack it. A
        ' sub-assembly that already has the name stops the descent into its children, and an empty
        ' value is not written but still recurses.
        If oInstruction Is Nothing Then
            Exit Sub
        End If
        For Each oSubAssembly As MultilevelBom In oAssembly
            If oSubAssembly.Instructions(oInstruction.Name) Is Nothing Then
                AddNewAssembyInstruction(oSubAssembly, oInstruction.Name, oInstruction.Value)
                AddAssembyInstructionToAllSubassemblies(oSubAssembly, oInstruction)
            End If
        Next
    End Sub



    ''' <summary>
    ''' Null-safe read: a missing instruction gives "", so callers can compare strings without a
    ''' Nothing check.
    ''' </summary>
    Private Function GetInstructionValues(ByVal oInstruction As MultilevelBomInstruction) As String

        If oInstruction Is Nothing Then
            Return ""
        Else
            Return oInstruction.Value
        End If
    End Function

    ''' <summary>
    ''' A missing or non-numeric value gives 0; otherwise the string converts implicitly to Single,
    ''' so "12.5" gives 12.5 and "abc" gives 0.
    ''' </summary>
    Private Function GetInstructionValues_Numeric(ByVal oInstruction As MultilevelBomInstruction) As Single
        If oInstruction Is Nothing Then
            Return 0
        Else
            If Not IsNumeric(oInstruction.Value) Then
                Return 0
            Else
                Return oInstruction.Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Add Dimension Instructions for the accessories.
    ''' </summary>
    ''' <param name="Common"></param>
    ''' <remarks></remarks>
    Private Sub AddWindowGroupDimensionInstructions(ByVal Common As WeltaRia.VSACommon)

        ' Both extents are computed once and written to each top-level assembly of every window.
        ' Because the names contain Width and Height, each also gets a fractional companion.
        Dim fCommonOverallFrameWidth As Single = ReturnCommonOverallFrameWidth(Common)
        Dim fCommonOverallFrameHeight As Single = ReturnCommonOverallFrameHeight(Common)

        For Each oWindow As AWindow In Common.Windows

            For Each oMultiLevelBom As MultilevelBom In oWindow.MultiLevelBOM
                AddNewAssembyInstruction(oMultiLevelBom, "Overall Common Reference Width", CStr(fCommonOverallFrameWidth))
                AddNewAssembyInstruction(oMultiLevelBom, "Overall Common Reference Height", CStr(fCommonOverallFrameHeight))
            Next
        Next

    End Sub


    ''' <summary>
    ''' Calculates and returns an overall common frame width.
    ''' </summary>
    ''' <param name="oCommon"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReturnCommonOverallFrameWidth(ByVal oCommon As AVSACommon) As Single
        ' The width is the span from the smallest StartX to the largest EndX, with the first
        ' window seeding both values. Windows spanning 0–36 and 40–72 give 72, gaps included, and
        ' no windows give 0.
        Dim blnFirstWindow As Boolean
        Dim fSmallestWindowStartX As Single = 0
        Dim fLargestWindowEndX As Single = 0
        blnFirstWindow = True

        For Each oWindow As AWindow In oCommon.Windows
            If blnFirstWindow = True Then
                fSmallestWindowStartX = oWindow.StartX
                fLargestWindowEndX = oWindow.EndX
                blnFirstWindow = False
            Else
                If oWindow.StartX < fSmallestWindowStartX Then
                    fSmallestWindowStartX = oWindow.StartX
                End If
                If oWindow.EndX > fLargestWindowEndX Then
                    fLargestWindowEndX = oWindow.EndX
                End If
            End If
        Next
        Return (fLargestWindowEndX - fSmallestWindowStartX)
    End Function
    ''' <summary>
    ''' Calculates and returns an overall common frame height.
    ''' </summary>
    ''' <param name="oCommon"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReturnCommonOverallFrameHeight(ByVal oCommon As AVSACommon) As Single

        ' The height uses the same bounding rule on StartY and EndY: windows spanning 10–50 and
        ' 0–30 give 50, and no windows give 0.
        Dim blnFirstWindow As Boolean
        Dim fSmallestWindowStartY As Single = 0
        Dim fLargestWindowEndY As Single = 0
        blnFirstWindow = True

        For Each oWindow As AWindow In oCommon.Windows
            If blnFirstWindow = True Then
                fSmallestWindowStartY = oWindow.StartY
                fLargestWindowEndY = oWindow.EndY
                blnFirstWindow = False
            Else
                If oWindow.StartY < fSmallestWindowStartY Then
                    fSmallestWindowStartY = oWindow.StartY
                End If
                If oWindow.EndY > fLargestWindowEndY Then
                    fLargestWindowEndY = oWindow.EndY
                End If
            End If
        Next
        Return (fLargestWindowEndY - fSmallestWindowStartY)
    End Function

    ''' <summary>
    ''' This assembly's own parts are filtered first. Each child is then filtered recursively before
    ''' its own check, so removals bubble up from the leaves. Walking indices from last to first
    ''' keeps removals from shifting entries that are still unvisited.
    ''' </summary>
    Private Sub AFilterBOMAssemblies(ByVal oAssembly As MultilevelBom)

        Dim iIndex As Integer = 0
        BFilterBOMPartListAssembliesOnly(oAssembly.Parts, oAssembly)

        If oAssembly.Count > 0 Then
            Dim strName As String
            For iIndex = oAssembly.Count - 1 To 0 Step -1
                strName = oAssembly(iIndex).Name
                AFilterBOMAssemblies(oAssembly(iIndex))

                ' A child is removed only when it has no sub-assemblies left and carries
                ' RemoveAssembly. Unmarked children, such as the kit assembly, always stay.
                If oAssembly(iIndex).Count < 1 AndAlso Not oAssembly(iIndex).Instructions("RemoveAssembly") Is Nothing Then


                    oAssembly.Remove(oAssembly(iIndex))

                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Applies the same bottom-up pruning to the window's top-level assemblies, so a marked
    ''' top-level assembly left with no sub-assemblies is itself removed.
    ''' </summary>
    Private Sub AFilterUnitBOMAssemblies(ByVal oWindow As AWindow)

        Dim iIndex As Integer = 0

        If oWindow.MultiLevelBOM.Count > 0 Then
            For iIndex = oWindow.MultiLevelBOM.Count - 1 To 0 Step -1
                Dim strName As String = oWindow.MultiLevelBOM(iIndex).Name

                AFilterBOMAssemblies(oWindow.MultiLevelBOM(iIndex))


                If oWindow.MultiLevelBOM(iIndex).Count < 1 AndAlso Not oWindow.MultiLevelBOM(iIndex).Instructions("RemoveAssembly") Is Nothing Then


                    oWindow.MultiLevelBOM.Remove(oWindow.MultiLevelBOM(iIndex))

                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The parts of oAssembly are filtered, but the tree pruning walks Common's top-level
    ''' assemblies. oAssembly's own children are pruned only if oAssembly is in that list.
    ''' </summary>
    Private Sub AFilterWrappingBOMAssemblies(ByVal common As VSACommon, ByVal oAssembly As MultilevelBom)

        Dim iIndex As Integer = 0
        BFilterBOMPartListAssembliesOnly(oAssembly.Parts, oAssembly)

        If common.MultiLevelBOM.Count > 0 Then
            Dim strName As String
            For iIndex = common.MultiLevelBOM.Count - 1 To 0 Step -1
                strName = common.MultiLevelBOM(iIndex).Name
                AFilterBOMAssemblies(common.MultiLevelBOM(iIndex))

                If common.MultiLevelBOM(iIndex).Count < 1 AndAlso Not common.MultiLevelBOM(iIndex).Instructions("RemoveAssembly") Is Nothing Then


                    common.MultiLevelBOM.Remove(common.MultiLevelBOM(iIndex))

                End If
            Next
        End If
    End Sub


#End Region


#End Region

End Class
