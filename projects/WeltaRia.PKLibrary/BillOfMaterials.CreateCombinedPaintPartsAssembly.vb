' Groups paint-related parts of a bill of materials into "Paint <color>" child assemblies.
' CreateCombinedPaintPartsAssembly walks a parts list. For each part not yet combined, it builds a
' fresh part and folds matching parts into it through CombineSimilarPaintParts and
' CheckIfPaintPartsCanBeCombined. It then moves selected instructions onto that fresh part and
' turns the originals into "Paint (QTY Tracker)" entries.
' CombinedPaintPartsAssemblyRoutingsAndInstructions then moves the "Bradedor Purchasing" route and
' its leadtime instructions from the part's current assembly onto the paint assembly. The
' "Combined Paint Part" instruction is the shared marker that keeps a part from starting a second
' group.
Imports System.Collections
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Private Fields"
#End Region

#Region "Combine Similar Paint Parts"
    ''' <summary>
    ''' Runs once per part in oPartsList. The color assembly is looked up or created before the
    ''' combined-state check, so a part already marked combined can still add an empty assembly for
    ''' its color if none exists yet.
    ''' </summary>
    Private Sub CreateCombinedPaintPartsAssembly(ByVal Common As VSACommon, _
                                                ByVal oParentAssembly As MultilevelBom, _
                                                ByVal oPartsList As MultilevelBomPartList)

        For Each oPart As MultilevelBomPart In oPartsList
            Dim oInsColor As Object = GetInstructionValues(oPart.Instructions("Color"))

            Dim oNewAssembly As New MultilevelBom("Paint", 1)
            oNewAssembly.Description = "Paint " & oInsColor
            Dim bIsRepetitive As Boolean = False
            ' Reuses an existing child whose description matches, e.g. color "Red" gives "Paint
            ' Red" and matches a child with that description. The loop has no Exit For, so if
            ' several children match, the last one wins.
            For Each oAssembly As MultilevelBom In oParentAssembly

                If oAssembly.Description = oNewAssembly.Description Then
                    bIsRepetitive = True
                    oNewAssembly = oAssembly
                End If
            Next

            If Not bIsRepetitive Then
                oParentAssembly.Add(oNewAssembly)
            End If

            ' The marker is set on this part and on every part CombineSimilarPaintParts folds in,
            ' so later iterations skip them and each group is built once.
            If oPart.Instructions("Combined Paint Part") Is Nothing Then
                ' The new part starts with the original's Value; CombineSimilarPaintParts then
                ' adds each match's Value onto it.
                Dim oNewPart As New MultilevelBomPart(oPart.ID, oPart.Value)
                oNewPart.SpecialOrder = oPart.SpecialOrder
                oNewPart.Description = oPart.Description

                AddNewPartInstruction(oPart, "Combined Paint Part", "True")
                CombineSimilarPaintParts(oPart, oNewPart, oPartsList)
                ' From here on the original stays in the list only as a quantity tracker; its real
                ' ID, description and special-order flag now live on oNewPart.
                oPart.ID = "Paint (QTY Tracker)"
                oPart.SpecialOrder = False
                oNewAssembly.Parts.Add(oNewPart)

                ' Parts whose color is "Mill" get a RemoveAssembly instruction on the tracker
                ' part, not on the new part.
                If GetInstructionValues(oPart.Instructions("Color")) = "Mill" Then
                    Dim oInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                    oPart.Instructions.Add(oInstruction)
                End If

                ' Copies a fixed set of descriptive instructions to the new part; any other name
                ' reaches Continue For and is not copied here.
                For Each oInstruction As MultilevelBomInstruction In oPart.Instructions
                    Select Case oInstruction.Name
                        Case "Color"
                        Case "Finish Type"
                        Case "Part Length"
                        Case "Profile"
                        Case "Color Abbreviation"
                        Case "Color Description"
                        Case "Supplier Color Code"
                        Case "Inventory Method"
                        Case "Receiving Warehouse Code"
                        Case "Receiving Warehouse Description"
                        Case Else
                            Continue For
                    End Select
                    AddNewPartInstruction(oNewPart, oInstruction.Name, oInstruction.Value)
                Next

                ' oList collects instructions to strip from the tracker part. For a Paint part
                ' every instruction is copied and none is removed. For other parts, EDI
                ' instructions and the listed purchasing instructions are copied and removed,
                ' while Price and Weight are removed without being copied.
                Dim oList As New MultilevelBomInstructionList
                For Each oInstruction As MultilevelBomInstruction In oPart.Instructions
                    If GetInstructionValues(oPart.Instructions("Part Type")) = "Paint" Then
                        AddNewPartInstruction(oNewPart, oInstruction.Name, oInstruction.Value)
                    Else
                        If oInstruction.Name.StartsWith("EDI ") Then
                            AddNewPartInstruction(oNewPart, oInstruction.Name, oInstruction.Value)
                            oList.Add(oInstruction)
                        ElseIf oInstruction.Name = "Price" Or oInstruction.Name = "Weight" Then
                            oList.Add(oInstruction)
                        Else
                            Select Case oInstruction.Name
                                Case "PurchaseDescription"
                                Case "1156W - Mill Parts List"
                                Case "2046W - Lineal Aluminum Extrusions"
                                Case "2071W - Lineal Aluminum Screen Extrusions"
                                Case "2207W - Quanex Aluminum Screen Extrusions"
                                Case "2067W - VistaLuxe Lineal Aluminum Extrusions"
                                Case "2087W - Custom Aluminum"
                                Case "2086W - Mica Aluminum"
                                Case "2023W - Anodized Aluminum"
                                Case "Destination"
                                Case "Preferred Paint Vendor"
                                Case "Preferred Vendor"
                                Case "2023W - Anodized Aluminum"
                                Case "Purchased Leadtime"
                                Case "Rush Purchased Leadtime"
                                Case Else
                                    Continue For
                            End Select
                            AddNewPartInstruction(oNewPart, oInstruction.Name, oInstruction.Value)
                            oList.Add(oInstruction)
                        End If
                    End If
                Next
                ' Deletion waits until the loop over oPart.Instructions has finished, so that
                ' collection is not changed while it is being enumerated. The same oList is reused
                ' below to strip those names from similar purchased parts.
                For Each oInstruction As MultilevelBomInstruction In oList
                    DeleteInstructionFromPart(oPart, oPart.Instructions(oInstruction.Name))
                Next


                CombinedPaintPartsAssemblyRoutingsAndInstructions(Common, oNewAssembly, oParentAssembly, oPart)

                ' A match needs a "Combined Purchased Part" instruction and must pass
                ' CheckIfPurchasedPartsCanBeCombined against the tracker part. Because And does
                ' not short-circuit, the check runs even when the marker is missing.
                For Each oSimilarPart As MultilevelBomPart In oPartsList

                    If oSimilarPart IsNot oNewPart AndAlso (Not oSimilarPart.Instructions("Combined Purchased Part") Is Nothing And _
                       CheckIfPurchasedPartsCanBeCombined(oPart, oSimilarPart)) Then
                        For Each oInstruction As MultilevelBomInstruction In oList
                            If Not oSimilarPart.Instructions(oInstruction.Name) Is Nothing Then
                                DeleteInstructionFromPart(oSimilarPart, oSimilarPart.Instructions(oInstruction.Name))
                            End If
                        Next
                        CombinedPaintPartsAssemblyRoutingsAndInstructions(Common, oNewAssembly, oParentAssembly, oSimilarPart)
                    End If
                Next
                ' Sorted last, after all copies, so the final instruction order does not depend on
                ' the order they were added.
                oNewPart.Instructions.Sort()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Merges every other part in the list that matches oPart into the group. Example: oPart has
    ''' Value 2 and Quantity "3", and one match has Value 5 and Quantity "4". oNewPart.Value becomes
    ''' 2 + 5 = 7, and oPart's Quantity becomes 7.
    ''' </summary>
    Private Sub CombineSimilarPaintParts(ByVal oPart As MultilevelBomPart, _
                                         ByVal oNewPart As MultilevelBomPart, _
                                         ByVal oPartsList As MultilevelBomPartList)
        Dim iQuantity As Single = GetInstructionValues_Numeric(oPart.Instructions("Quantity"))
        Dim oSimilarPart As MultilevelBomPart

        For Each oSimilarPart In oPartsList
            If Not oSimilarPart Is oPart Then
                If CheckIfPaintPartsCanBeCombined(oPart, oSimilarPart) Then
                    AddNewPartInstruction(oSimilarPart, "Combined Paint Part", "True")

                    oNewPart.Value += oSimilarPart.Value

                    ' Quantity is summed only when both parts have a numeric Quantity; otherwise
                    ' oPart's Quantity is left unchanged, while Value above is still added.
                    If Not oPart.Instructions("Quantity") Is Nothing And _
                       Not oSimilarPart.Instructions("Quantity") Is Nothing Then
                        If IsNumeric(oPart.Instructions("Quantity").Value) And IsNumeric(oSimilarPart.Instructions("Quantity").Value) Then
                            oPart.Instructions("Quantity").Value = CSng(oPart.Instructions("Quantity").Value) + CSng(oSimilarPart.Instructions("Quantity").Value)
                        End If
                    End If

                    ' Matched parts become trackers too and carry the combined marker, so the
                    ' outer loop will not start a new group from them.
                    oSimilarPart.ID = "Paint (QTY Tracker)"
                    oSimilarPart.SpecialOrder = False
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns False unless oPart1's Part Type is "Paint"; Exit Function leaves the default False.
    ''' oPart2's Part Type is not checked. A match then needs equal Profile, equal ID and equal
    ''' PurchaseDescription.
    ''' </summary>
    Private Function CheckIfPaintPartsCanBeCombined(ByRef oPart1 As MultilevelBomPart, ByVal oPart2 As MultilevelBomPart) As Boolean
        Dim bCanBeCombined As Boolean = False
        If GetInstructionValues(oPart1.Instructions("Part Type")) = "Paint" Then
        Else
            Exit Function
        End If

        Dim sProfile1 As String = GetInstructionValues(oPart1.Instructions("Profile"))
        Dim sProfile2 As String = GetInstructionValues(oPart2.Instructions("Profile"))
        Dim sColor1 As String = GetInstructionValues(oPart1.Instructions("PurchaseDescription"))
        Dim sColor2 As String = GetInstructionValues(oPart2.Instructions("PurchaseDescription"))


        If sProfile1 = sProfile2 And oPart1.ID = oPart2.ID And sColor1 = sColor2 Then
            bCanBeCombined = True
        End If
        Return bCanBeCombined
    End Function

    ''' <summary>
    ''' Moves purchasing routing from the assembly that currently holds oPart onto the combined
    ''' paint assembly. This happens only when the combined assembly contains a special-order or
    ''' Paint-type part.
    ''' </summary>
    Private Sub CombinedPaintPartsAssemblyRoutingsAndInstructions(ByVal common As VSACommon, _
                                                                  ByVal oCombinedPurchasedPartsAssembly As MultilevelBom, _
                                                                  ByVal oParentAssembly As MultilevelBom, _
                                                                  ByVal oPart As MultilevelBomPart)

        Dim bIsCombinedPurchasedPart As Boolean = False
        ' One qualifying part is enough; the loop stops at the first one found.
        For Each oPartInCombinedPurchasedAssembly As MultilevelBomPart In oCombinedPurchasedPartsAssembly.Parts
            If oPartInCombinedPurchasedAssembly.SpecialOrder Or GetInstructionValues(oPartInCombinedPurchasedAssembly.Instructions("Part Type")) = "Paint" Then
                bIsCombinedPurchasedPart = True
                Exit For
            End If
        Next

        If bIsCombinedPurchasedPart Then
            ' The route is added only once even though this method runs for several parts placed
            ' in the same combined assembly.
            If Not CSSharedFunctions.BOM_CheckRouteCodeExist(oCombinedPurchasedPartsAssembly, "Bradedor Purchasing") Then
                CSSharedFunctions.BOM_AddRouteCodes(oCombinedPurchasedPartsAssembly.Routing, "Bradedor Purchasing", 107, 0, 0)
            End If

            Dim oAssembly As MultilevelBom = Nothing
            ' Where the part is searched depends on the parent's name: the common BOM list for
            ' "Common Instructions", or the parent's children for "Unit". Any other name never
            ' passes oAssembly to GetCurrentAssemblyForPart, so it stays Nothing and nothing below
            ' runs.
            If oParentAssembly.Name = "Common Instructions" Then
                Dim oChilrens As ArrayList = common.MultiLevelBOM
                For Each oChildren As MultilevelBom In oChilrens
                    GetCurrentAssemblyForPart(oChildren, oPart, oAssembly)
                Next
            ElseIf oParentAssembly.Name = "Unit" Then
                Dim oChilrens As ArrayList = oParentAssembly
                For Each oChildren As MultilevelBom In oChilrens
                    GetCurrentAssemblyForPart(oChildren, oPart, oAssembly)
                Next
            End If

            If Not oAssembly Is Nothing Then
                Dim bRouteExits As Boolean = False
                For Each oPart1 As MultilevelBomPart In oAssembly.Parts
                    ' The route stays on the source assembly while any other special-order part
                    ' there still needs it; it is removed only when oPart was the last one.
                    If Not oPart1 Is oPart And oPart1.SpecialOrder Then
                        bRouteExits = True
                        Exit For
                    End If
                Next

                If bRouteExits = False Then
                    DeleteRoutingFromAssembly(oAssembly, "Bradedor Purchasing")
                    Dim oList As New MultilevelBomInstructionList

                    ' Leadtime instructions are moved (copied, then deleted after the loop).
                    ' Product Sequence, Releasing View and Schedule Calendar are copied but kept
                    ' on the source assembly.
                    For Each oInstruction As MultilevelBomInstruction In oAssembly.Instructions
                        Select Case oInstruction.Name
                            Case "Leadtime Bradedor Purchasing", "Leadtime Bradedor Purchasing With Offset"
                                AddNewAssembyInstruction(oCombinedPurchasedPartsAssembly, oInstruction.Name, oInstruction.Value)
                                oList.Add(oInstruction)
                            Case "Product Sequence", "Releasing View", "Schedule Calendar"
                                AddNewAssembyInstruction(oCombinedPurchasedPartsAssembly, oInstruction.Name, oInstruction.Value)
                            Case Else
                        End Select
                    Next

                    For Each oInstruction As MultilevelBomInstruction In oList
                        DeleteInstructionFromAssembly(oAssembly, oAssembly.Instructions(oInstruction.Name))
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies AFilterBOMParts to an assembly, then recurses into each child, so the whole tree is
    ''' visited parent-first; recursion ends at assemblies with no children.
    ''' </summary>
    Private Sub FilterPartsFromAssemblyAndSubAssembly(ByVal oAssembly As MultilevelBom)

        AFilterBOMParts(oAssembly)

        For Each oChildren As MultilevelBom In oAssembly
            FilterPartsFromAssemblyAndSubAssembly(oChildren)
        Next
    End Sub

    ''' <summary>
    ''' Only oPart1's Part Type selects the rule. Non-Paint parts match on Profile, Color and
    ''' numeric Part Length, with lengths compared exactly as Single values. Paint parts use the
    ''' same Profile, ID and PurchaseDescription rule as CheckIfPaintPartsCanBeCombined.
    ''' </summary>
    Private Function CheckIfPurchasedPartsCanBeCombined(ByRef oPart1 As MultilevelBomPart, ByVal oPart2 As MultilevelBomPart) As Boolean
        Dim bCanBeCombined As Boolean = False
        If GetInstructionValues(oPart1.Instructions("Part Type")) <> "Paint" Then
            Dim sProfile1 As String = GetInstructionValues(oPart1.Instructions("Profile"))
            Dim sProfile2 As String = GetInstructionValues(oPart2.Instructions("Profile"))
            Dim sColor1 As String = GetInstructionValues(oPart1.Instructions("Color"))
            Dim sColor2 As String = GetInstructionValues(oPart2.Instructions("Color"))
            Dim iLength1 As Single = GetInstructionValues_Numeric(oPart1.Instructions("Part Length"))
            Dim iLength2 As Single = GetInstructionValues_Numeric(oPart2.Instructions("Part Length"))

            If sProfile1 = sProfile2 And sColor1 = sColor2 And _
               iLength1 = iLength2 Then
                bCanBeCombined = True
            End If
        Else
            If GetInstructionValues(oPart1.Instructions("Part Type")) = "Paint" Then
                Dim sProfile1 As String = GetInstructionValues(oPart1.Instructions("Profile"))
                Dim sProfile2 As String = GetInstructionValues(oPart2.Instructions("Profile"))
                Dim sColor1 As String = GetInstructionValues(oPart1.Instructions("PurchaseDescription"))
                Dim sColor2 As String = GetInstructionValues(oPart2.Instructions("PurchaseDescription"))
                If sProfile1 = sProfile2 And oPart1.ID = oPart2.ID And sColor1 = sColor2 Then
                    bCanBeCombined = True
                End If
            Else
                Exit Function
            End If
        End If
        Return bCanBeCombined
    End Function

#End Region

End Class
