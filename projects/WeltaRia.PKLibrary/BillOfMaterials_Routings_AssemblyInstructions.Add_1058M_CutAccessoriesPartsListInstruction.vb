' Classifies one cut accessory part of an exterior or interior casing/accessories assembly for the
' cut accessories parts list, and gives it a label routing and a sort order. The category comes
' from answers on the first window and its parent wrapping. Radius or geometric wrapping on the
' sub-mull group turns the category into "Specials" unless certain assembly answers cancel it. The
' part's Part Type may be overwritten from trim or jamb answers. The wrapping assembly then gets
' Mull, Field Mull and Product Identifier instructions where it lacks them, and a setup-length
' instruction is added to the part last.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Math
Imports TormeVex

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Every lookup reads Common.Windows(0), so at least one window must exist, and both casing
    ''' branches cast its ParentWrapping to VSAWrapping.
    ''' </summary>
    Private Sub Add_1058M_CutAccessoriesPartsListInstruction(ByVal Common As VSACommon, ByVal oWrappingAssembly As TormeVex.MultilevelBom, ByVal oPart As TormeVex.MultilevelBomPart)

        Dim strExteriorColor, strUnitType, strExteriorCoating, strExteriorTrim, strInteriorTrim, strJambsApplied, strExtensionJambFinish, sCoating As String

        ' Unit type is used only to force the jamb answer to "No" for component part kits.
        strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Unit Type", True, "")

        Dim oSMG As MullHelpers.SubMullGroup
        oSMG = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        Dim bGeometric As Boolean = oPart.Description.Contains("3 1/2")
        Dim bRadiusWrapping As Boolean = CheckIfRadiusWrapping(oSMG)
        Dim bGeometricWrapping As Boolean = CheckIfGeometricWrapping(oSMG)

        ' Overlap starts true when either wrapping check on the sub-mull group is true, and the
        ' assembly answers below can only clear it, never set it.
        Dim bOverLap As Boolean = bRadiusWrapping Or bGeometricWrapping

        ' Parts without a Radius instruction lose overlap on any of these four assembly answers,
        ' while radius parts lose it only when jambs are not applied or are back-ordered; each
        ' right-hand side checks for Nothing before reading Value.
        If oPart.Instructions("Radius") Is Nothing Then
            If oWrappingAssembly.Name = "Exterior Casing/Accessories" And (oWrappingAssembly.Instructions("Apply Exterior Casing/Accessories") IsNot Nothing AndAlso oWrappingAssembly.Instructions("Apply Exterior Casing/Accessories").Value = "No") Then
                bOverLap = False
            End If
            If oWrappingAssembly.Name = "Interior Casing/Accessories" And (oWrappingAssembly.Instructions("Apply Interior Casing/Accessories") IsNot Nothing AndAlso oWrappingAssembly.Instructions("Apply Interior Casing/Accessories").Value = "No") Then
                bOverLap = False
            End If
            If oWrappingAssembly.Name = "Interior Casing/Accessories" And (oWrappingAssembly.Instructions("Jambs Applied") IsNot Nothing AndAlso (oWrappingAssembly.Instructions("Jambs Applied").Value = "No" Or oWrappingAssembly.Instructions("Jambs Applied").Value = "Component Back-Order")) Then
                bOverLap = False
            End If
            ' Any non-empty value in this instruction counts as purchased, whatever its text.
            If oWrappingAssembly.Name = "Interior Casing/Accessories" And (oWrappingAssembly.Instructions("Purchased From Bradedor") IsNot Nothing AndAlso oWrappingAssembly.Instructions("Purchased From Bradedor").Value.Length > 0) Then
                bOverLap = False
            End If
        ElseIf oPart.Instructions("Radius") IsNot Nothing Then
            If oWrappingAssembly.Name = "Interior Casing/Accessories" And (oWrappingAssembly.Instructions("Jambs Applied") IsNot Nothing AndAlso (oWrappingAssembly.Instructions("Jambs Applied").Value = "No" Or oWrappingAssembly.Instructions("Jambs Applied").Value = "Component Back-Order")) Then
                bOverLap = False
            End If
        End If

        ' If the assembly name matches neither case below, these are still added with their
        ' starting values: an empty list value, the fixed label routing and sort "100".
        Dim CutAccessoriesPartsListInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("1058M - Cut Accessories Parts List", "")
        Dim CutAccessoriesPartsLabelInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("1258M - Cut Accessories Parts Label", "Manawa Final Assembly")
        Dim SortPartsInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Sort Parts", "100")

        strExteriorColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Color", True, "")
        ' The exterior coating answer is consulted only in the exterior branch.
        sCoating = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating", True, "")

        Select Case oWrappingAssembly.Name
            Case "Exterior Casing/Accessories"
                strExteriorTrim = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
                strExteriorCoating = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True, "")

                ' Overlap is checked first, then the two "Yes" answers; for example, coating "Yes"
                ' with apply "No" gives "Painted Loose", and both "No" give "Loose".
                If bOverLap Then
                    CutAccessoriesPartsListInstruction.Value = "Specials"
                ElseIf sCoating = "Yes" And strExteriorCoating = "Yes" Then
                    CutAccessoriesPartsListInstruction.Value = "Painted Applied"
                ElseIf sCoating = "Yes" Then
                    CutAccessoriesPartsListInstruction.Value = "Painted Loose"
                ElseIf strExteriorCoating = "Yes" Then
                    CutAccessoriesPartsListInstruction.Value = "Applied"
                Else
                    CutAccessoriesPartsListInstruction.Value = "Loose"
                End If

                If Not oPart.Instructions("Part Type") Is Nothing Then
                    ' The whole trim answer, not just the matched word, becomes the Part Type; the
                    ' Sill Nosing check runs second, so it wins for sill nosing parts.
                    If strExteriorTrim.Contains("Brickmould") Or strExteriorTrim.Contains("Flat Casing") Or strExteriorTrim.Contains("Channel") Or strExteriorTrim.Contains("Stucco") Or strExteriorTrim.Contains("Expander") Then
                        oPart.Instructions("Part Type").Value = strExteriorTrim
                    End If
                    If oPart.Description.Contains("Sill Nosing") Then
                        oPart.Instructions("Part Type").Value = "Sill Nosing"
                    End If
                End If

                ' Sort orders group the list: extension jambs 10, interior casing 20, exterior
                ' casing 30, anything else 100.
                SortPartsInstruction.Value = 30

            Case "Interior Casing/Accessories"

                strJambsApplied = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jambs Applied", True, "")
                strInteriorTrim = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Interior Casing/Accessories", True, "")
                ' In this branch the variable holds the "Apply Interior Casing/Accessories"
                ' answer, so the "Yes" test below means applied, not a trim name.
                strExteriorTrim = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Apply Interior Casing/Accessories", True, "")
                strExtensionJambFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb Finish", True, "")

                ' Forcing "No" makes the jamb block below always run for kits, ending in "Loose"
                ' unless overlap holds.
                If strUnitType = "Component Part Kit" Then
                    strJambsApplied = "No"
                End If

                ' JO 144622
                If strExteriorTrim <> "" Then
                    If bOverLap Then
                        CutAccessoriesPartsListInstruction.Value = "Specials"
                    ElseIf strExteriorTrim = "Yes" Then
                        CutAccessoriesPartsListInstruction.Value = "Applied"
                    Else
                        CutAccessoriesPartsListInstruction.Value = "Loose"
                    End If
                    If Not oPart.Instructions("Part Type") Is Nothing Then
                        ' A "None" or empty interior trim leaves the existing Part Type untouched.
                        If strInteriorTrim <> "None" And strInteriorTrim <> "" Then
                            oPart.Instructions("Part Type").Value = strInteriorTrim
                        End If
                    End If
                    SortPartsInstruction.Value = 20
                End If

                ' JO 144622
                If strJambsApplied <> "" Then
                    ' This block runs after the interior trim block, so when both answers are
                    ' non-empty the jamb category and sort order 10 overwrite the trim values.
                    If bOverLap Then
                        CutAccessoriesPartsListInstruction.Value = "Specials"
                    ElseIf strExtensionJambFinish <> "Unfinished" And strExtensionJambFinish <> "" And strExtensionJambFinish <> "Primed" And Not oPart.SpecialOrder Then
                        CutAccessoriesPartsListInstruction.Value = "Painted "
                    Else
                        CutAccessoriesPartsListInstruction.Value = ""
                    End If

                    ' With overlap the value stays exactly "Specials", with no Applied or Loose
                    ' suffix.
                    If bOverLap = False Then
                        If strJambsApplied = "Yes" Then
                            CutAccessoriesPartsListInstruction.Value &= "Applied"
                        Else
                            CutAccessoriesPartsListInstruction.Value &= "Loose"
                        End If
                    End If

                    If Not oPart.Instructions("Part Type") Is Nothing AndAlso Not oPart.Instructions("Part Width (Fractional Inches)") Is Nothing Then
                        ' For example, a width value of "4 9/16" gives the Part Type "4 9/16
                        ' Extension Jamb".
                        oPart.Instructions("Part Type").Value = oPart.Instructions("Part Width (Fractional Inches)").Value & " Extension Jamb"
                    End If

                    SortPartsInstruction.Value = 10
                End If
        End Select

        '2010-06-14 ZIR 34894
        oPart.Instructions.Add(CutAccessoriesPartsListInstruction)
        oPart.Instructions.Add(CutAccessoriesPartsLabelInstruction)
        oPart.Instructions.Add(SortPartsInstruction)
        ' The part-level Specials flag is added only with overlap, after the three instructions
        ' that every part receives.
        If bOverLap Then AddNewPartInstruction(oPart, "Specials", "Yes") 'Item2433
        'END 2010-06-14 ZIR 34894

        If oWrappingAssembly.Instructions("Mull") Is Nothing Then

            'Add Mull instruction
            Dim newMullInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Mull", "No")
            ' Without Mull Components the new instruction is dropped and the assembly gets no Mull
            ' instruction, so this check runs again for the next part of the same assembly.
            If (Common.MultiLevelBOM("Mull Components")) IsNot Nothing Then
                newMullInstruction.Value = "Yes"
                oWrappingAssembly.Instructions.Add(newMullInstruction)

                If oWrappingAssembly.Instructions("Field Mull") Is Nothing Then
                    Dim _FieldMull As Boolean = False
                    ' The first mull component typed "FieldMull" adds the Field Mull instruction
                    ' and ends the loop; if none matches, no Field Mull instruction is added.
                    For Each subMull As MultilevelBom In Common.MultiLevelBOM("Mull Components")
                        If subMull.Instructions("Mull Type") IsNot Nothing AndAlso subMull.Instructions("Mull Type").Value = "FieldMull" Then
                            'Add Field Mull instruction
                            AddNewAssemblyInstruction(oWrappingAssembly, "Field Mull", "Yes")
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

        ' The identifier is the first four characters of the unit's Product Sequence, taken only
        ' when the sequence is longer than four characters: "ABCDE12" gives "ABCD", and a
        ' four-character sequence adds nothing.
        If oWrappingAssembly.Instructions("Product Identifier") Is Nothing AndAlso Common.Windows(0) IsNot Nothing AndAlso Common.Windows(0).MultiLevelBOM.Count > 0 AndAlso Common.Windows(0).MultiLevelBOM(0).Name = "Unit" AndAlso Common.Windows(0).MultiLevelBOM(0).Instructions("Product Sequence") IsNot Nothing AndAlso Common.Windows(0).MultiLevelBOM(0).Instructions("Product Sequence").Value.Length > 4 Then
            AddNewAssemblyInstruction(oWrappingAssembly, "Product Identifier", Common.Windows(0).MultiLevelBOM(0).Instructions("Product Sequence").Value.Substring(0, 4))
        End If

        'Item2434
        AddSetupLengthInstruction(Common, oPart)

    End Sub


End Class
