' Groups aluminium and roll-form parts that are bought in, so each group becomes one purchased
' part and the original parts become labour parts. GetAllPurchasedPartsToBeCombined first gathers
' candidate parts from the assembly tree into a list. CreateCombinedPurchasedPartsAssembly then
' walks that list and, for each part not yet marked, builds a combined part and folds every
' combinable part from the same list into it through CombineSimilarPurchasedParts. It also moves
' purchase-related instructions from the labour parts onto the combined part.
' CombinedPurchasedPartsAssemblyRoutingsAndInstructions moves the purchasing routing and lead-time
' instructions from the part's own assembly onto the combined assembly. The "Combined Purchased
' Part" instruction is the shared marker that stops a part from being processed twice.
Imports TormeVex
Imports ZALDETIA.DetailLibrary
Imports WeltaRia

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Combined Purchased Parts Assembly"

    ''' <summary>
    ''' oPartsList is expected to come from GetAllPurchasedPartsToBeCombined, and parts in it are
    ''' changed in place (ID, SpecialOrder, instructions) as the loop goes.
    ''' </summary>
    Private Sub CreateCombinedPurchasedPartsAssembly(ByVal Common As VSACommon, ByVal oParentAssembly As MultilevelBom, ByVal oPartsList As MultilevelBomPartList)
        For Each oPart As MultilevelBomPart In oPartsList
            ' Profile and Color form the description that decides which combined assembly a part
            ' belongs to, so all parts sharing both land under one assembly name.
            Dim sColor As Object = GetInstructionValues(oPart.Instructions("Color"))
            Dim sProfile As Object = GetInstructionValues(oPart.Instructions("Profile"))

            ' A new assembly object is built on every pass, but it is added to the parent only if
            ' no child assembly of the parent already has the same description.
            Dim oCombinedPurchasedPartsAssembly As New MultilevelBom("Combined Purchased Parts", 1)
            oCombinedPurchasedPartsAssembly.Description = "Combined Purchased Parts " & sProfile & " " & sColor

            Dim bAssemblyAlreadyExist As Boolean = False
            ' The match is made on Description alone, not on the assembly name, which is the same
            ' "Combined Purchased Parts" for every group.
            For Each oAssembly As MultilevelBom In oParentAssembly
                If oAssembly.Description = oCombinedPurchasedPartsAssembly.Description Then
                    bAssemblyAlreadyExist = True
                End If
            Next

            If bAssemblyAlreadyExist = False Then
                oParentAssembly.Add(oCombinedPurchasedPartsAssembly)
            End If

            ' Parts already folded into a combined part on an earlier pass carry this marker and
            ' are skipped, so each group is built once, from its first member in list order.
            If oPart.Instructions("Combined Purchased Part") Is Nothing Then
                'Combine Similar Purchased Parts
                Dim oCombinedpurchasedPart As New MultilevelBomPart(oPart.ID, oPart.Value) With {.SpecialOrder = oPart.SpecialOrder}
                ' The purchased part keeps the original ID, Value and SpecialOrder, while the
                ' original part is turned into a labour part further down.
                With oCombinedpurchasedPart
                    .Description = "Purchased " & GetInstructionValues(oPart.Instructions("Part Type")) & " " & GetInstructionValues(oPart.Instructions("Profile")) & " " & GetInstructionValues(oPart.Instructions("Part Length (Fractional Inches)"))
                End With
                ' Marking the original here lets the later pass over similar parts and later outer
                ' iterations recognise it as already combined.
                AddNewPartInstruction(oPart, "Combined Purchased Part", "True")
                ' Price seeds both Price and Cost, and CombineSimilarPurchasedParts adds each
                ' similar part's price onto both, so they stay equal.
                AddNewPartInstruction(oCombinedpurchasedPart, "Price", GetInstructionValues(oPart.Instructions("Price")))
                AddNewPartInstruction(oCombinedpurchasedPart, "Cost", GetInstructionValues(oPart.Instructions("Price")))
                AddNewPartInstruction(oCombinedpurchasedPart, "Weight", GetInstructionValues(oPart.Instructions("Weight")))
                ' Price, Cost and Weight must already be on the new part at this point, because
                ' the summing step writes into them.
                CombineSimilarPurchasedParts(oPart, oCombinedpurchasedPart, oPartsList)
                'Add Labor Part
                oPart.ID = "MakeToOrderAluminumPart"
                ' The original becomes a labour part: the aluminium labour ID by default, or the
                ' roll-form one when its Part Class contains "Cladding".
                If GetInstructionValues(oPart.Instructions("Part Class")).Contains("Cladding") = True Then oPart.ID = "MakeToOrderRollFormPart"
                ' Clearing SpecialOrder here leaves the combined part, which copied the flag
                ' earlier, as the only special-order carrier.
                oPart.SpecialOrder = False

                oCombinedPurchasedPartsAssembly.Parts.Add(oCombinedpurchasedPart)
                ' Mill-coloured labour parts get a RemoveAssembly instruction;
                ' CombineSimilarPurchasedParts does the same for each similar part.
                If GetInstructionValues(oPart.Instructions("Color")) = "Mill" Then
                    Dim oInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                    oPart.Instructions.Add(oInstruction)
                End If
                ' Additional Length records how much the rounding up adds to the summed value; for
                ' example, if a raw total of 12.3 rounds up to 13, 0.7 is stored.
                Dim Quantity As Single = oCombinedpurchasedPart.Value
                Dim Quantity2 As Single = GeneralMath.Round(oCombinedpurchasedPart.Value, 1, GeneralMath.RoundDirection.Up)
                Dim Quantity3 As Single = Quantity2 - Quantity
                Dim oQuantityInstruction As New MultilevelBomInstruction("Additional Length", Quantity3)
                oCombinedpurchasedPart.Instructions.Add(oQuantityInstruction)

                ' The combined part's quantity is replaced by the rounded-up total only after the
                ' difference has been recorded.
                oCombinedpurchasedPart.Value = GeneralMath.Round(oCombinedpurchasedPart.Value, 1, GeneralMath.RoundDirection.Up)
                ' These descriptive instructions are copied onto the combined part and also stay
                ' on the labour part.
                For Each Instruction As MultilevelBomInstruction In oPart.Instructions
                    Select Case Instruction.Name
                        Case "Color", "Finish Type", "Part Length", "Profile", "Color Abbreviation", "Color Description", "Supplier Color Code", "Inventory Method", "Receiving Warehouse Code", "Receiving Warehouse Description"
                            AddNewPartInstruction(oCombinedpurchasedPart, Instruction.Name, Instruction.Value)
                    End Select
                Next
                ' Instructions to strip from the labour part are collected first and deleted after
                ' the loop, so the collection being enumerated is not changed mid-loop.
                Dim oRemoveInstructionsList As New MultilevelBomInstructionList
                For Each Instruction As MultilevelBomInstruction In oPart.Instructions
                    ' EDI instructions belong to the purchase, so they are moved to the combined
                    ' part rather than copied.
                    If Instruction.Name.StartsWith("EDI ") Then
                        AddNewPartInstruction(oCombinedpurchasedPart, Instruction.Name, Instruction.Value)
                        'Remove this instruction from the purchased part
                        oRemoveInstructionsList.Add(Instruction)
                    ElseIf Instruction.Name = "Price" Or Instruction.Name = "Weight" Then
                        ' Price and Weight are only removed, not copied, because the combined part
                        ' already holds the summed values.
                        oRemoveInstructionsList.Add(Instruction)
                    Else
                        Select Case Instruction.Name
                            ' Supplier, vendor, destination and lead-time instructions are
                            ' likewise moved from the labour part to the combined part.
                            Case "PurchaseDescription", "1156W - Mill Parts List", "2046W - Lineal Aluminum Extrusions", "2071W - Lineal Aluminum Screen Extrusions", "2207W - Quanex Aluminum Screen Extrusions", "2067W - VistaLuxe Lineal Aluminum Extrusions", _
                                "2087W - Custom Aluminum", "2086W - Mica Aluminum", "2023W - Anodized Aluminum", "Destination", "Preferred Paint Vendor", "Preferred Vendor", "2023W - Anodized Aluminum", "Purchased Leadtime", "Rush Purchased Leadtime"
                                AddNewPartInstruction(oCombinedpurchasedPart, Instruction.Name, Instruction.Value)
                                'Remove this instruction from the purchased part
                                oRemoveInstructionsList.Add(Instruction)
                        End Select
                    End If
                Next
                'Remove instruction
                For Each Instruction As MultilevelBomInstruction In oRemoveInstructionsList
                    ' Deletion looks each instruction up again by name on the part.
                    DeleteInstructionFromPart(oPart, oPart.Instructions(Instruction.Name))
                Next

                'Combine Routings and Instructions
                CombinedPurchasedPartsAssemblyRoutingsAndInstructions(Common, oCombinedPurchasedPartsAssembly, oParentAssembly, oPart)
                'Same Purchased parts
                For Each oSimilarPart As MultilevelBomPart In oPartsList
                    ' Similar parts were marked by CombineSimilarPurchasedParts above, so this
                    ' pass strips the same instruction names from them and moves their routing
                    ' data too.
                    If oSimilarPart IsNot oCombinedpurchasedPart AndAlso oSimilarPart.Instructions("Combined Purchased Part") IsNot Nothing And CheckIfPurchasedPartsCanBeCombined(oPart, oSimilarPart) = True Then
                        For Each oInstruction As MultilevelBomInstruction In oRemoveInstructionsList
                            ' A similar part may lack some of the names removed from the first
                            ' part, so each one is checked before deleting.
                            If oSimilarPart.Instructions(oInstruction.Name) IsNot Nothing Then
                                DeleteInstructionFromPart(oSimilarPart, oSimilarPart.Instructions(oInstruction.Name))
                            End If
                        Next
                        CombinedPurchasedPartsAssemblyRoutingsAndInstructions(Common, oCombinedPurchasedPartsAssembly, oParentAssembly, oSimilarPart)
                    End If
                Next
                ' Instructions were appended in several passes, so they are sorted once at the
                ' end.
                oCombinedpurchasedPart.Instructions.Sort()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Combine Routings and Instructions
    ''' </summary>
    Private Sub CombinedPurchasedPartsAssemblyRoutingsAndInstructions(ByVal common As VSACommon, ByVal oCombinedPurchasedPartsAssembly As MultilevelBom, ByVal oParentAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)
        ' Routing work happens only when at least one part in the combined assembly is special
        ' order; otherwise the method does nothing.
        Dim bSpecialOrder As Boolean = False
        For Each oCombinedPart As MultilevelBomPart In oCombinedPurchasedPartsAssembly.Parts
            If oCombinedPart.SpecialOrder = True Then
                bSpecialOrder = True
                Exit For
            End If
        Next
        'Add Routings
        If bSpecialOrder = True Then
            'check if routing exist in the combined assembly
            If Not CSSharedFunctions.BOM_CheckRouteCodeExist(oCombinedPurchasedPartsAssembly, "Bradedor Purchasing") Then
                ' The check above keeps repeated calls for parts in the same group from adding the
                ' routing twice.
                CSSharedFunctions.BOM_AddRouteCodes(oCombinedPurchasedPartsAssembly.Routing, "Bradedor Purchasing", 107, 0, 0)
            End If

            ' The assembly that directly owns the part is searched under common.MultiLevelBOM for
            ' "Common Instructions", or under the parent's children for "Unit"; any other parent
            ' name leaves it Nothing and skips the move.
            Dim oMultilevelBom As MultilevelBom = Nothing
            If oParentAssembly.Name = "Common Instructions" Then
                For Each oAssembly As MultilevelBom In common.MultiLevelBOM
                    GetCurrentAssemblyForPart(oAssembly, oPart, oMultilevelBom)
                Next
            ElseIf oParentAssembly.Name = "Unit" Then
                For Each oAssembly As MultilevelBom In oParentAssembly
                    GetCurrentAssemblyForPart(oAssembly, oPart, oMultilevelBom)
                Next
            End If

            ' The owning assembly loses its purchasing routing, since that step now lives on the
            ' combined assembly.
            If oMultilevelBom IsNot Nothing Then
                'Delete Routings
                DeleteRoutingFromAssembly(oMultilevelBom, "Bradedor Purchasing")

                Dim oRemoveInstructionsList As New MultilevelBomInstructionList

                'Add Assembly Routings
                For Each oInstruction As MultilevelBomInstruction In oMultilevelBom.Instructions
                    ' Lead-time instructions are moved (copied, then deleted from the owner),
                    ' while sequencing and calendar instructions are copied and left in place.
                    Select Case oInstruction.Name
                        Case "Leadtime Bradedor Purchasing", "Leadtime Bradedor Purchasing With Offset"
                            AddNewAssembyInstruction(oCombinedPurchasedPartsAssembly, oInstruction.Name, oInstruction.Value)
                            'Remove this instruction from the assembly
                            oRemoveInstructionsList.Add(oInstruction)
                        Case "Product Sequence", "Releasing View", "Schedule Calendar"
                            AddNewAssembyInstruction(oCombinedPurchasedPartsAssembly, oInstruction.Name, oInstruction.Value)
                    End Select

                Next
                'Remove instruction
                For Each Instruction As MultilevelBomInstruction In oRemoveInstructionsList
                    ' As with parts, deletion runs after the loop and finds each instruction again
                    ' by name on the owning assembly.
                    DeleteInstructionFromAssembly(oMultilevelBom, oMultilevelBom.Instructions(Instruction.Name))
                Next

            End If
        End If
    End Sub

    ''' <summary>
    ''' Depth-first search that returns, through oCurrentAssembly, the first assembly whose own
    ''' Parts holds oPart.
    ''' </summary>
    Private Sub GetCurrentAssemblyForPart(ByVal oParentAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart, ByRef oCurrentAssembly As MultilevelBom)
        ' Once a result is set, every further recursive call returns at once, so the first match
        ' wins.
        If oCurrentAssembly IsNot Nothing Then Exit Sub
        'Parts
        For Each oSearchedPart As MultilevelBomPart In oParentAssembly.Parts
            ' The match is by reference, so an equal but separate part object is not found.
            If oSearchedPart Is oPart Then
                oCurrentAssembly = oParentAssembly
                Exit Sub
            End If
        Next
        ' Direct parts are checked before descending into child assemblies.
        For Each oAssembly As MultilevelBom In oParentAssembly
            GetCurrentAssemblyForPart(oAssembly, oPart, oCurrentAssembly)
            If oCurrentAssembly IsNot Nothing Then Exit Sub
        Next
    End Sub

    ''' <summary>
    ''' Combine Similar Purchased Parts
    ''' </summary>
    Private Sub CombineSimilarPurchasedParts(ByVal oPart As MultilevelBomPart, ByVal oNewPart As MultilevelBomPart, ByVal oPartsList As MultilevelBomPartList)
        Dim Quantity As Single = GetInstructionValues_Numeric(oPart.Instructions("Quantity"))
        Dim Profile As String = GetInstructionValues(oPart.Instructions("Profile"))
        Dim Color As String = GetInstructionValues(oPart.Instructions("Color"))
        Dim LengthBeforeRounding As Single = GetInstructionValues_Numeric(oPart.Instructions("Part Length"))

        ' Each part in the list that is combinable with oPart is absorbed into it; matching is
        ' always against oPart, not chained through other absorbed parts.
        For Each oKeyPart As MultilevelBomPart In oPartsList
            If oKeyPart IsNot oPart AndAlso CheckIfPurchasedPartsCanBeCombined(oPart, oKeyPart) = True Then

                ' The marker makes the caller's outer loop skip this part later and picks it up in
                ' the caller's similar-part pass.
                AddNewPartInstruction(oKeyPart, "Combined Purchased Part", "True")
                ' Quantities add up, e.g. 4.5 plus 3.25 gives 7.75 before the caller rounds it up.
                oNewPart.Value += oKeyPart.Value

                'Combine the prices
                If oNewPart.Instructions("Price") IsNot Nothing And oKeyPart.Instructions("Price") IsNot Nothing Then
                    ' Prices are summed only when both parts have a Price; e.g. 10 plus 4 writes
                    ' 14 into both Price and Cost.
                    Dim TestPrice_a As Single = GetInstructionValues_Numeric(oNewPart.Instructions("Price"))
                    Dim TestPrice_b As Single = GetInstructionValues_Numeric(oKeyPart.Instructions("Price"))
                    Dim TestPrice3 As Single = TestPrice_a + TestPrice_b
                    oNewPart.Instructions("Price").Value = TestPrice3
                    ' Relies on the caller having added Cost alongside Price before calling.
                    oNewPart.Instructions("Cost").Value = TestPrice3
                End If
                'Combine the weights
                If oNewPart.Instructions("Weight") IsNot Nothing And oKeyPart.Instructions("Weight") IsNot Nothing Then
                    ' Weights are summed under the same rule, and only when both parts have a
                    ' Weight.
                    Dim Weight_a As Single = GetInstructionValues_Numeric(oNewPart.Instructions("Weight"))
                    Dim Weight_b As Single = GetInstructionValues_Numeric(oKeyPart.Instructions("Weight"))
                    Dim Weight3 As Single = Weight_a + Weight_b
                    oNewPart.Instructions("Weight").Value = Weight3
                End If

                'Add Labor Part
                oKeyPart.ID = "MakeToOrderAluminumPart"
                ' The absorbed part becomes a labour part by the same rule the caller applies to
                ' the first part.
                If GetInstructionValues(oKeyPart.Instructions("Part Class")).Contains("Cladding") = True Then oKeyPart.ID = "MakeToOrderRollFormPart"
                oKeyPart.SpecialOrder = False
                If GetInstructionValues(oKeyPart.Instructions("Color")) = "Mill" Then
                    Dim oInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                    oKeyPart.Instructions.Add(oInstruction)
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Recursively fills oPartsList with candidate parts, parents' own parts before those of their
    ''' child assemblies.
    ''' </summary>
    Private Sub GetAllPurchasedPartsToBeCombined(ByVal oAssembly As MultilevelBom, ByVal oPartsList As MultilevelBomPartList)
        ' An "Additional Length" assembly and its whole subtree are skipped, since the exit comes
        ' before the recursion.
        If oAssembly.Name.StartsWith("Additional Length") Then Exit Sub
        For Each oPart As MultilevelBomPart In oAssembly.Parts
            ' Parts with a Radius instruction, cut-to-length parts and the BUAPP profile are never
            ' candidates.
            If oPart.Instructions("Radius") Is Nothing And _
                GetInstructionValues(oPart.Instructions("Cut To Length")) <> "True" And _
                GetInstructionValues(oPart.Instructions("Profile")) <> "BUAPP" Then

                'Check for all the aluminum parts instead for the purchased parts otherwise "Profile1, Profile2" will not be copied to all of the labour parts
                Select Case oPart.ID
                    ' Parts with these IDs are added whatever their other instructions are.
                    Case "AluminumExtrusion", "AluminumExtrusionPainting", "AluminumExtrusionAnodizing", "RollFormPainting"
                        oPartsList.Add(oPart)
                    Case Else
                        ' Other parts qualify only if they are Mill parts flagged as the mill part
                        ' of a painted part, or special-order parts of class "Aluminum Extrusion".
                        If GetInstructionValues(oPart.Instructions("Color")) = "Mill" And GetInstructionValues(oPart.Instructions("BOM_MillPartForPaintedPart")) = "True" Then
                            oPartsList.Add(oPart)
                        ElseIf GetInstructionValues(oPart.Instructions("Part Class")) = "Aluminum Extrusion" And oPart.SpecialOrder = True Then
                            oPartsList.Add(oPart)
                        End If
                End Select

            End If
        Next
        For Each oLevelAssembly As MultilevelBom In oAssembly
            GetAllPurchasedPartsToBeCombined(oLevelAssembly, oPartsList)
        Next
    End Sub

#End Region

End Class
