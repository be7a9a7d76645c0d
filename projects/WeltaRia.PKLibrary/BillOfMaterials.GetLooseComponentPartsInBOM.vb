' Walks multilevel bill-of-materials trees to collect parts by their instruction values and
' regroups them into combined assemblies. Recursive collectors add matching parts from an assembly
' and every nested sub-assembly to a list the caller supplies, with a parent's parts before its
' children's. The two combine routines repeat one pattern over four scopes of a VSACommon: its
' top-level BOMs, each window, the additional lines of each window set's parent group, and its own
' additional lines. In each scope they collect parts, call a create routine when the scope's first
' BOM has the expected name, and then run BOMs through FilterPartsFromAssemblyAndSubAssembly. A
' separate helper copies a fixed set of named instructions onto another assembly without
' overwriting any it already has.
Imports TormeVex
Imports WeltaRia


Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Depth-first collector: adds the qualifying parts of oAssembly to oPartsList, then recurses
    ''' into each sub-assembly with the same list. The list ends up holding matches from the whole
    ''' tree, parents first. The caller owns the list; it is only appended to, never cleared.
    ''' </summary>
    Private Sub GetLooseComponentPartsInBOM(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal strLooseInstructionName As String, ByVal oPartsList As TormeVex.MultilevelBomPartList)
        Dim oSubAssembly As TormeVex.MultilevelBom
        Dim oPart As TormeVex.MultilevelBomPart

        If oAssembly.Name = "Panel 3" Then
            Dim BreakPoint As Boolean
            BreakPoint = True
        End If


        For Each oPart In oAssembly.Parts
            ' A part qualifies when it has an instruction named strLooseInstructionName whose
            ' value is "Yes" or "True", and it has no "RemoveAssembly" instruction of any value.
            ' The Nothing test comes first, so the Value reads never run on a missing instruction.
            ' For example, a part whose loose instruction is "No" is skipped, and so is one set to
            ' "Yes" that also carries RemoveAssembly.
            If oPart.Instructions(strLooseInstructionName) IsNot Nothing AndAlso (oPart.Instructions(strLooseInstructionName).Value = "Yes" Or oPart.Instructions(strLooseInstructionName).Value = "True") AndAlso oPart.Instructions("RemoveAssembly") Is Nothing Then
                oPartsList.Add(oPart)
            End If
        Next

        ' Enumerating a MultilevelBom yields its child assemblies, so the recursion stops at
        ' assemblies that have no children.
        For Each oSubAssembly In oAssembly
            GetLooseComponentPartsInBOM(oWindow, oSubAssembly, strLooseInstructionName, oPartsList)

        Next
    End Sub

    ''' <summary>
    ''' Only instructions whose names are in the fixed list below are copied from the original
    ''' assembly. Any other name is ignored. A listed name already present on the new assembly keeps
    ''' its existing value rather than being overwritten.
    ''' </summary>
    Private Sub CopyCommonInstructionsToNewALIAssembly(ByVal NewCommonInstrucitonsAssembly As TormeVex.MultilevelBom, ByVal OriginalCommonInstructionsAssembly As TormeVex.MultilevelBom)
        Dim oCommonInstruction As TormeVex.MultilevelBomInstruction
        For Each oCommonInstruction In OriginalCommonInstructionsAssembly.Instructions
            Select Case oCommonInstruction.Name
                Case "Order Change",
                     "Note to Manufacturing (Applied to Each Selected Unit)",
                     "Note to Purchasing (Applied to Each Selected Unit)",
                     "Accessory Notes (Applied to Each Selected Unit)",
                     "Mulling Notes (Applied to Each Selected Unit)",
                     "Final Assembly Notes (Applied to Each Selected Unit)",
                     "Shipping Notes (Applied to Each Selected Unit)",
                     "Assembly Description", "Milenix Project", "All Product Sequences"
                    ' The name lookup returns Nothing when the target lacks the instruction, and
                    ' only then is a copy added; this is what preserves the target's own values.
                    If NewCommonInstrucitonsAssembly.Instructions(oCommonInstruction.Name) Is Nothing Then
                        Call AddNewAssembyInstruction(NewCommonInstrucitonsAssembly, oCommonInstruction.Name, oCommonInstruction.Value)
                    End If
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Builds combined purchased-part assemblies for each scope. Every scope runs the same three
    ''' steps in this order. First, fill a part list with GetAllPurchasedPartsToBeCombined over the
    ''' scope's BOMs. Next, call CreateCombinedPurchasedPartsAssembly if the scope's first BOM has
    ''' the expected name. Last, pass the scope's BOMs to FilterPartsFromAssemblyAndSubAssembly.
    ''' Common is passed ByRef, but this method only reads it and passes it on.
    ''' </summary>
    Private Sub AddCombinedPurchasedAssemblies(ByRef Common As VSACommon)
        Dim oPurchasedPartsBeingCombined As New MultilevelBomPartList
        Dim orderBom As TormeVex.MultilevelBom
        Dim unitBom As TormeVex.MultilevelBom
        Dim commonInstructions As TormeVex.MultilevelBom
        Dim additionalLinesBom As TormeVex.MultilevelBom
        Dim purchaseAssembly As TormeVex.MultilevelBom

        Dim oPurchasedPartsBeingCombined2 As TormeVex.MultilevelBomPartList
        Dim oWindow As WeltaRia.AWindow
        Dim unitBom2 As TormeVex.MultilevelBom
        Dim commonInstructions2 As TormeVex.MultilevelBom

        Dim oWindowSet As WeltaRia.Windowset
        Dim intWindowSetCtr As Integer
        Dim orderBom3 As TormeVex.MultilevelBom
        Dim commonInstructions3 As TormeVex.MultilevelBom

        Dim intLineNumber As Integer
        Dim commonInstructions4 As TormeVex.MultilevelBom
        Dim additionalLinesBom4 As TormeVex.MultilevelBom
        Dim purchaseAssembly4 As TormeVex.MultilevelBom

        ' Order-level scope: a single list is filled from all of Common's top-level BOMs.
        For Each orderBom In Common.MultiLevelBOM
            Call GetAllPurchasedPartsToBeCombined(orderBom, oPurchasedPartsBeingCombined)
        Next

        If Not oPurchasedPartsBeingCombined Is Nothing Then
            ' Only the first BOM is treated as the instruction holder. If it has any name other
            ' than "Common Instructions", no combined assembly is created, but the filter pass
            ' below still runs.
            commonInstructions = Common.MultiLevelBOM(0)
            If Not commonInstructions Is Nothing AndAlso commonInstructions.Name = "Common Instructions" Then
                Call CreateCombinedPurchasedPartsAssembly(Common, commonInstructions, oPurchasedPartsBeingCombined)
            End If

            For Each purchaseAssembly In Common.MultiLevelBOM
                Call FilterPartsFromAssemblyAndSubAssembly(purchaseAssembly)
            Next
        End If

        For Each oWindow In Common.Windows
            ' A fresh list for each window keeps that window's parts apart from the parts of every
            ' other window.
            oPurchasedPartsBeingCombined2 = New TormeVex.MultilevelBomPartList

            For Each unitBom In oWindow.MultiLevelBOM
                Call GetAllPurchasedPartsToBeCombined(unitBom, oPurchasedPartsBeingCombined2)
            Next

            If Not oPurchasedPartsBeingCombined2 Is Nothing AndAlso oWindow.MultiLevelBOM.Count > 0 Then
                ' The Count check guards this index when a window has no BOMs. For windows, the
                ' first BOM must be named "Unit" rather than "Common Instructions".
                commonInstructions2 = oWindow.MultiLevelBOM(0)
                If Not commonInstructions2 Is Nothing AndAlso commonInstructions2.Name = "Unit" Then
                    Call CreateCombinedPurchasedPartsAssembly(Common, commonInstructions2, oPurchasedPartsBeingCombined2)
                End If

                ' In this scope, only the sub-assemblies of the window's first BOM go through the
                ' filter, not every top-level BOM of the window.
                For Each unitBom2 In commonInstructions2
                    Call FilterPartsFromAssemblyAndSubAssembly(unitBom2)
                Next
            End If
        Next

        Dim oAdditionalLinesBeingCombined3 As TormeVex.MultilevelBomPartList = New TormeVex.MultilevelBomPartList
        ' Window-set scope: each additional line of the set's parent window group is handled on
        ' its own. That additional line, not Common, is the owner passed to the create call.
        For Each oWindowSet In Common.WindowSets
            For intWindowSetCtr = 0 To oWindowSet.ParentWindowGroup.AdditionalLines.Count - 1
                For Each orderBom3 In oWindowSet.ParentWindowGroup.AdditionalLines(intWindowSetCtr).MultiLevelBOM
                    Call GetAllPurchasedPartsToBeCombined(orderBom3, oAdditionalLinesBeingCombined3)
                Next

                If Not oAdditionalLinesBeingCombined3 Is Nothing AndAlso oWindowSet.ParentWindowGroup.AdditionalLines(intWindowSetCtr).MultiLevelBOM.Count > 0 Then
                    commonInstructions3 = oWindowSet.ParentWindowGroup.AdditionalLines(intWindowSetCtr).MultiLevelBOM(0)
                    If Not commonInstructions3 Is Nothing AndAlso commonInstructions3.Name = "Common Instructions" Then
                        Call CreateCombinedPurchasedPartsAssembly(oWindowSet.ParentWindowGroup.AdditionalLines(intWindowSetCtr), commonInstructions3, oAdditionalLinesBeingCombined3)
                    End If

                    For Each additionalLinesBom In oWindowSet.ParentWindowGroup.AdditionalLines(intWindowSetCtr).MultiLevelBOM
                        Call FilterPartsFromAssemblyAndSubAssembly(additionalLinesBom)
                    Next
                End If
            Next
        Next

        Dim oPurchasedPartsBeingCombined4A As TormeVex.MultilevelBomPartList = New TormeVex.MultilevelBomPartList

        ' Common's own additional lines go through the same steps, and each line is the owner
        ' passed to CreateCombinedPurchasedPartsAssembly.
        For intLineNumber = 0 To Common.AdditionalLines.Count - 1
            For Each purchaseAssembly4 In Common.AdditionalLines(intLineNumber).MultiLevelBOM
                Call GetAllPurchasedPartsToBeCombined(purchaseAssembly4, oPurchasedPartsBeingCombined4A)
            Next

            If Not oPurchasedPartsBeingCombined4A Is Nothing AndAlso Common.AdditionalLines(intLineNumber).MultiLevelBOM.Count > 0 Then

                commonInstructions4 = Common.AdditionalLines(intLineNumber).MultiLevelBOM(0)
                If Not commonInstructions4 Is Nothing AndAlso commonInstructions4.Name = "Common Instructions" Then
                    Call CreateCombinedPurchasedPartsAssembly(Common.AdditionalLines(intLineNumber), commonInstructions4, oPurchasedPartsBeingCombined4A)
                End If

                For Each additionalLinesBom4 In Common.AdditionalLines(intLineNumber).MultiLevelBOM
                    Call FilterPartsFromAssemblyAndSubAssembly(additionalLinesBom4)
                Next
            End If

        Next
    End Sub

    ''' <summary>
    ''' Paint counterpart of AddCombinedPurchasedAssemblies, with the same four scopes and step
    ''' order, using GetAllPaintPartsToBeCombined and CreateCombinedPaintPartsAssembly. Below the
    ''' order level, a new list is made for each window and each additional line, so no parts carry
    ''' over from one to the next.
    ''' </summary>
    Private Sub AddCombinedPaintAssemblies(ByRef Common As VSACommon)
        Dim oPaintPartsBeingCombined As New MultilevelBomPartList
        Dim orderBom As TormeVex.MultilevelBom
        Dim commonInstructions As TormeVex.MultilevelBom
        Dim newCombineAssembly As TormeVex.MultilevelBom

        Dim oPaintPartsBeingCombined2 As TormeVex.MultilevelBomPartList
        Dim oWindow As WeltaRia.AWindow
        Dim unitBom2 As TormeVex.MultilevelBom
        Dim commonInstructions2 As TormeVex.MultilevelBom
        Dim newCombineAssembly2 As TormeVex.MultilevelBom

        Dim oWindowSet As WeltaRia.Windowset
        Dim intWindowSetCtr As Integer
        Dim orderBom3 As TormeVex.MultilevelBom
        Dim commonInstructions3 As TormeVex.MultilevelBom
        Dim newCombineAssembly3 As TormeVex.MultilevelBom

        Dim intLineNumber As Integer
        Dim oPaintPartsBeingCombined4 As TormeVex.MultilevelBomPartList
        Dim orderBom4 As TormeVex.MultilevelBom
        Dim commonInstructions4 As TormeVex.MultilevelBom
        Dim newCombineAssembly4 As TormeVex.MultilevelBom

        For Each orderBom In Common.MultiLevelBOM
            Call GetAllPaintPartsToBeCombined(orderBom, oPaintPartsBeingCombined)
        Next

        ' The Count check guards the MultiLevelBOM(0) read when Common has no top-level BOMs.
        If Not oPaintPartsBeingCombined Is Nothing AndAlso Common.MultiLevelBOM.Count > 0 Then
            commonInstructions = Common.MultiLevelBOM(0)
            If Not commonInstructions Is Nothing AndAlso commonInstructions.Name = "Common Instructions" Then
                Call CreateCombinedPaintPartsAssembly(Common, commonInstructions, oPaintPartsBeingCombined)
            End If

            For Each newCombineAssembly In Common.MultiLevelBOM
                Call FilterPartsFromAssemblyAndSubAssembly(newCombineAssembly)
            Next
        End If

        For Each oWindow In Common.Windows
            oPaintPartsBeingCombined2 = New TormeVex.MultilevelBomPartList

            For Each unitBom2 In oWindow.MultiLevelBOM
                Call GetAllPaintPartsToBeCombined(unitBom2, oPaintPartsBeingCombined2)
            Next

            If Not oPaintPartsBeingCombined2 Is Nothing AndAlso oWindow.MultiLevelBOM.Count > 0 Then
                commonInstructions2 = oWindow.MultiLevelBOM(0)
                ' As in the purchased version, a window's first BOM must be named "Unit" before a
                ' combined assembly is created for it.
                If Not commonInstructions2 Is Nothing AndAlso commonInstructions2.Name = "Unit" Then
                    Call CreateCombinedPaintPartsAssembly(Common, commonInstructions2, oPaintPartsBeingCombined2)
                End If

                ' Only the children of the window's first BOM are filtered, and this happens even
                ' when that BOM was not named "Unit".
                For Each newCombineAssembly2 In commonInstructions2
                    Call FilterPartsFromAssemblyAndSubAssembly(newCombineAssembly2)
                Next
            End If
        Next

        Dim oPaintPartsBeingCombined3A As TormeVex.MultilevelBomPartList

        For Each oWindowSet In Common.WindowSets
            For intWindowSetCtr = 0 To oWindowSet.ParentWindowGroup.AdditionalLines.Count - 1
                ' A new list for each additional line of the parent group keeps each line's paint
                ' parts separate.
                oPaintPartsBeingCombined3A = New MultilevelBomPartList
                For Each orderBom3 In oWindowSet.ParentWindowGroup.AdditionalLines(intWindowSetCtr).MultiLevelBOM
                    Call GetAllPaintPartsToBeCombined(orderBom3, oPaintPartsBeingCombined3A)
                Next

                If Not oPaintPartsBeingCombined3A Is Nothing AndAlso oWindowSet.ParentWindowGroup.AdditionalLines(intWindowSetCtr).MultiLevelBOM.Count > 0 Then
                    ''Sort out the Common Instructions
                    commonInstructions3 = oWindowSet.ParentWindowGroup.AdditionalLines(intWindowSetCtr).MultiLevelBOM(0)
                    If Not commonInstructions3 Is Nothing AndAlso commonInstructions3.Name = "Common Instructions" Then
                        Call CreateCombinedPaintPartsAssembly(oWindowSet.ParentWindowGroup.AdditionalLines(intWindowSetCtr), commonInstructions3, oPaintPartsBeingCombined3A)
                    End If

                    For Each newCombineAssembly3 In oWindowSet.ParentWindowGroup.AdditionalLines(intWindowSetCtr).MultiLevelBOM
                        Call FilterPartsFromAssemblyAndSubAssembly(newCombineAssembly3)
                    Next
                End If
            Next
        Next

        ''''Do the Same for Additional Line 
        For intLineNumber = 0 To Common.AdditionalLines.Count - 1
            ' Each of Common's additional lines also starts with an empty list before its BOMs are
            ' scanned.
            oPaintPartsBeingCombined4 = New MultilevelBomPartList

            For Each orderBom4 In Common.AdditionalLines(intLineNumber).MultiLevelBOM
                Call GetAllPaintPartsToBeCombined(orderBom4, oPaintPartsBeingCombined4)
            Next

            If Not oPaintPartsBeingCombined4 Is Nothing AndAlso Common.AdditionalLines(intLineNumber).MultiLevelBOM.Count > 0 Then
                commonInstructions4 = Common.AdditionalLines(intLineNumber).MultiLevelBOM(0)
                If Not commonInstructions4 Is Nothing AndAlso commonInstructions4.Name = "Common Instructions" Then
                    Call CreateCombinedPaintPartsAssembly(Common.AdditionalLines(intLineNumber), commonInstructions4, oPaintPartsBeingCombined4)
                End If

                For Each newCombineAssembly4 In Common.AdditionalLines(intLineNumber).MultiLevelBOM
                    Call FilterPartsFromAssemblyAndSubAssembly(newCombineAssembly4)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Depth-first paint collector. A part of oAssembly is appended when its "Part Class"
    ''' instruction, read through GetInstructionValues, equals "PAINT". Every sub-assembly is then
    ''' visited with the same list. For example, assembly A holding painted part P1, with
    ''' sub-assembly B holding painted P2 and unpainted P3, yields [P1, P2].
    ''' </summary>
    Private Sub GetAllPaintPartsToBeCombined(ByVal oAssembly As TormeVex.MultilevelBom, ByVal oPartsList As TormeVex.MultilevelBomPartList)
        Dim subAssembly As TormeVex.MultilevelBom
        Dim part As TormeVex.MultilevelBomPart

        For Each part In oAssembly.Parts
            If GetInstructionValues(part.Instructions("Part Class")) = "PAINT" Then
                oPartsList.Add(part)
            End If
        Next

        ' The recursion shares one list, so the caller receives a single flat list drawn from
        ' every level of the tree.
        For Each subAssembly In oAssembly
            Call GetAllPaintPartsToBeCombined(subAssembly, oPartsList)
        Next

    End Sub

End Class
