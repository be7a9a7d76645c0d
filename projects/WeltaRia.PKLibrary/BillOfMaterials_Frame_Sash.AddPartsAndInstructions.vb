' Turns one part row and up to ten name/value instruction pairs into a bill-of-materials part
' under a given assembly. The part is created with its description and quantity, given an ID
' through PK_LookupAttribute when a table ID is supplied, and appended to the assembly's Parts
' before the ten instruction slots are walked in order. Each instruction named as a dimension,
' with a numeric value, gets a companion instruction holding that value rounded to 1/64 inch and
' written as a fraction. A last step replaces the ID when no table ID was given or the lookup gave
' an empty result. The replacement is the first lookup attribute, or the value of an attached
' Profile instruction if there is one.
Option Strict Off
Option Explicit On

Imports System
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Data.OleDb

Imports ZALDETIA.Utilities.MicrosoftOffice.Excel.XMLSpreadsheet
Imports ZALDETIA.ConfigurationManagement.ProductConfigurationManagement
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Frame_Sash
	Inherits VSAPKLibrary

    ''' <summary>
    ''' Instructions arrive in ten fixed name/value slots. A slot whose name is exactly "-" is
    ''' skipped, while any other name, even an empty string, becomes an instruction. The three
    ''' lookup attributes reach PK_LookupAttribute only when strTableID is not empty, and
    ''' strLookupAttr1 doubles as the fallback part ID. Each call adds one part to oAssembly, and
    ''' slots run from 1 to 10, so instructions appear in slot order with each dimension companion
    ''' directly after its source instruction.
    ''' </summary>
    Private Sub AddPartsAndInstructions(ByVal SourceWindow As Window, _
                                        ByVal oMLB As MultilevelBom, _
                                        ByVal oAssembly As MultilevelBom, _
                                        ByVal strTableID As String, _
                                        ByVal strPartDescription As String, _
                                        ByVal sQuantity As Single, _
                                        ByVal strLookupAttr1 As String, _
                                        ByVal strLookupAttr2 As String, _
                                        ByVal strLookupAttr3 As String, _
                                        ByVal strInstructionName1 As String, _
                                        ByVal strInstructionValue1 As String, _
                                        ByVal strInstructionName2 As String, _
                                        ByVal strInstructionValue2 As String, _
                                        ByVal strInstructionName3 As String, _
                                        ByVal strInstructionValue3 As String, _
                                        ByVal strInstructionName4 As String, _
                                        ByVal strInstructionValue4 As String, _
                                        ByVal strInstructionName5 As String, _
                                        ByVal strInstructionValue5 As String, _
                                        ByVal strInstructionName6 As String, _
                                        ByVal strInstructionValue6 As String, _
                                        ByVal strInstructionName7 As String, _
                                        ByVal strInstructionValue7 As String, _
                                        ByVal strInstructionName8 As String, _
                                        ByVal strInstructionValue8 As String, _
                                        ByVal strInstructionName9 As String, _
                                        ByVal strInstructionValue9 As String, _
                                        ByVal strInstructionName10 As String, _
                                        ByVal strInstructionValue10 As String)


        Dim oPart As New MultilevelBomPart(strPartDescription, sQuantity)
        ' Reused for every slot; the dimension check reads the name back from this object rather
        ' than from the parameter.
        Dim oInstruction As MultilevelBomInstruction

        oPart.Description = strPartDescription

        ' With no table ID the lookup is skipped and the ID stays as the constructor left it, so
        ' the fallback at the end of the method always supplies it.
        If strTableID <> "" Then
            ' The ID comes from the named table keyed by up to three attributes; an empty result
            ' is also replaced by the fallback at the end.
            oPart.ID = PK_LookupAttribute(SourceWindow, strTableID, strLookupAttr1, strLookupAttr2, strLookupAttr3)
        End If

        ' The part joins the assembly before any instruction is built, so an exception in a later
        ' slot leaves it in the assembly with only the instructions added so far.
        oAssembly.Parts.Add(oPart)

        ' Slot 1: only an exact "-" marks an unused slot; any other text, blank included, is
        ' treated as a real instruction name.
        If strInstructionName1 <> "-" Then
            oInstruction = New MultilevelBomInstruction(strInstructionName1, strInstructionValue1)
            ' Instructions are attached through the last entry of oAssembly.Parts, which is
            ' expected to be the part appended above; the final ID step reads oPart.Instructions,
            ' so both must refer to the same part.
            oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction)

            ' Only these five names produce a fractional copy, matched exactly; every other name,
            ' Profile included, is stored once as given.
            If oInstruction.Name = "Cut Length" Or oInstruction.Name = "Part Length" Or _
                oInstruction.Name = "Rough Opening Width" Or oInstruction.Name = "Rough Opening Height" Or oInstruction.Name = "Part Width" Then
                ' IsNumeric guards the conversion, so text values add no companion and raise no
                ' conversion error.
                If IsNumeric(strInstructionValue1) Then
                    ' Single keeps about seven significant digits, so very long decimal strings
                    ' lose precision before the rounding below.
                    Dim sFrac As Single = CType(strInstructionValue1, Single)
                    ' 0.015625 is 1/64 with NEAREST rounding. For example, "12.3" gives 12.3 × 64
                    ' = 787.2, which rounds to 787, that is 12 and 19/64. The appended double
                    ' quote marks inches.
                    Dim sFrac_In_Fraction As String = GeneralMath.ConvertDecimalToFraction(sFrac, 0.015625, TormeVex.GeneralMath.RoundDirection.NEAREST) & """"
                    ' The companion is named after its source, e.g. "Cut Length (Fractional
                    ' Inches)", and is added right after the source instruction.
                    Dim oInstruction2 As New MultilevelBomInstruction(strInstructionName1 & " (Fractional Inches)", sFrac_In_Fraction)
                    oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction2)
                End If
            End If
        End If

        ' Slot 2 repeats slot 1's steps with its own name and value. Any change to the dimension
        ' list or the rounding step must be made in all ten copies.
        If strInstructionName2 <> "-" Then
            oInstruction = New MultilevelBomInstruction(strInstructionName2, strInstructionValue2)
            oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction)

            If oInstruction.Name = "Cut Length" Or oInstruction.Name = "Part Length" Or _
                oInstruction.Name = "Rough Opening Width" Or oInstruction.Name = "Rough Opening Height" Or oInstruction.Name = "Part Width" Then
                If IsNumeric(strInstructionValue2) Then
                    Dim sFrac As Single = CType(strInstructionValue2, Single)
                    Dim sFrac_In_Fraction As String = GeneralMath.ConvertDecimalToFraction(sFrac, 0.015625, TormeVex.GeneralMath.RoundDirection.NEAREST) & """"
                    Dim oInstruction2 As New MultilevelBomInstruction(strInstructionName2 & " (Fractional Inches)", sFrac_In_Fraction)
                    oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction2)
                End If
            End If
        End If

        ' Slots are independent: a "-" in an earlier slot does not stop later ones, so gaps
        ' between used slots are allowed.
        If strInstructionName3 <> "-" Then
            oInstruction = New MultilevelBomInstruction(strInstructionName3, strInstructionValue3)
            oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction)

            If oInstruction.Name = "Cut Length" Or oInstruction.Name = "Part Length" Or _
                oInstruction.Name = "Rough Opening Width" Or oInstruction.Name = "Rough Opening Height" Or oInstruction.Name = "Part Width" Then
                If IsNumeric(strInstructionValue3) Then
                    Dim sFrac As Single = CType(strInstructionValue3, Single)
                    Dim sFrac_In_Fraction As String = GeneralMath.ConvertDecimalToFraction(sFrac, 0.015625, TormeVex.GeneralMath.RoundDirection.NEAREST) & """"
                    Dim oInstruction2 As New MultilevelBomInstruction(strInstructionName3 & " (Fractional Inches)", sFrac_In_Fraction)
                    oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction2)
                End If
            End If
        End If

        ' The same name may appear in several slots. Each occurrence adds its own instruction and,
        ' for dimensions, its own companion, with no duplicate check.
        If strInstructionName4 <> "-" Then
            oInstruction = New MultilevelBomInstruction(strInstructionName4, strInstructionValue4)
            oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction)

            If oInstruction.Name = "Cut Length" Or oInstruction.Name = "Part Length" Or _
                oInstruction.Name = "Rough Opening Width" Or oInstruction.Name = "Rough Opening Height" Or oInstruction.Name = "Part Width" Then
                If IsNumeric(strInstructionValue4) Then
                    Dim sFrac As Single = CType(strInstructionValue4, Single)
                    Dim sFrac_In_Fraction As String = GeneralMath.ConvertDecimalToFraction(sFrac, 0.015625, TormeVex.GeneralMath.RoundDirection.NEAREST) & """"
                    Dim oInstruction2 As New MultilevelBomInstruction(strInstructionName4 & " (Fractional Inches)", sFrac_In_Fraction)
                    oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction2)
                End If
            End If
        End If

        ' A Profile instruction may sit in any slot; its value is only read after all ten slots,
        ' when the ID fallback runs.
        If strInstructionName5 <> "-" Then
            oInstruction = New MultilevelBomInstruction(strInstructionName5, strInstructionValue5)
            oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction)

            If oInstruction.Name = "Cut Length" Or oInstruction.Name = "Part Length" Or _
                oInstruction.Name = "Rough Opening Width" Or oInstruction.Name = "Rough Opening Height" Or oInstruction.Name = "Part Width" Then
                If IsNumeric(strInstructionValue5) Then
                    Dim sFrac As Single = CType(strInstructionValue5, Single)
                    Dim sFrac_In_Fraction As String = GeneralMath.ConvertDecimalToFraction(sFrac, 0.015625, TormeVex.GeneralMath.RoundDirection.NEAREST) & """"
                    Dim oInstruction2 As New MultilevelBomInstruction(strInstructionName5 & " (Fractional Inches)", sFrac_In_Fraction)
                    oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction2)
                End If
            End If
        End If

        If strInstructionName6 <> "-" Then
            oInstruction = New MultilevelBomInstruction(strInstructionName6, strInstructionValue6)
            oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction)

            If oInstruction.Name = "Cut Length" Or oInstruction.Name = "Part Length" Or _
                oInstruction.Name = "Rough Opening Width" Or oInstruction.Name = "Rough Opening Height" Or oInstruction.Name = "Part Width" Then
                If IsNumeric(strInstructionValue6) Then
                    Dim sFrac As Single = CType(strInstructionValue6, Single)
                    Dim sFrac_In_Fraction As String = GeneralMath.ConvertDecimalToFraction(sFrac, 0.015625, TormeVex.GeneralMath.RoundDirection.NEAREST) & """"
                    Dim oInstruction2 As New MultilevelBomInstruction(strInstructionName6 & " (Fractional Inches)", sFrac_In_Fraction)
                    oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction2)
                End If
            End If
        End If

        ' Companions do not count against the ten slots, so a part can end with up to twenty
        ' instructions when every slot is a numeric dimension.
        If strInstructionName7 <> "-" Then
            oInstruction = New MultilevelBomInstruction(strInstructionName7, strInstructionValue7)
            oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction)

            If oInstruction.Name = "Cut Length" Or oInstruction.Name = "Part Length" Or _
                oInstruction.Name = "Rough Opening Width" Or oInstruction.Name = "Rough Opening Height" Or oInstruction.Name = "Part Width" Then
                If IsNumeric(strInstructionValue7) Then
                    Dim sFrac As Single = CType(strInstructionValue7, Single)
                    Dim sFrac_In_Fraction As String = GeneralMath.ConvertDecimalToFraction(sFrac, 0.015625, TormeVex.GeneralMath.RoundDirection.NEAREST) & """"
                    Dim oInstruction2 As New MultilevelBomInstruction(strInstructionName7 & " (Fractional Inches)", sFrac_In_Fraction)
                    oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction2)
                End If
            End If
        End If

        If strInstructionName8 <> "-" Then
            oInstruction = New MultilevelBomInstruction(strInstructionName8, strInstructionValue8)
            oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction)

            If oInstruction.Name = "Cut Length" Or oInstruction.Name = "Part Length" Or _
                oInstruction.Name = "Rough Opening Width" Or oInstruction.Name = "Rough Opening Height" Or oInstruction.Name = "Part Width" Then
                If IsNumeric(strInstructionValue8) Then
                    Dim sFrac As Single = CType(strInstructionValue8, Single)
                    Dim sFrac_In_Fraction As String = GeneralMath.ConvertDecimalToFraction(sFrac, 0.015625, TormeVex.GeneralMath.RoundDirection.NEAREST) & """"
                    Dim oInstruction2 As New MultilevelBomInstruction(strInstructionName8 & " (Fractional Inches)", sFrac_In_Fraction)
                    oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction2)
                End If
            End If
        End If

        If strInstructionName9 <> "-" Then
            oInstruction = New MultilevelBomInstruction(strInstructionName9, strInstructionValue9)
            oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction)

            If oInstruction.Name = "Cut Length" Or oInstruction.Name = "Part Length" Or _
                oInstruction.Name = "Rough Opening Width" Or oInstruction.Name = "Rough Opening Height" Or oInstruction.Name = "Part Width" Then
                If IsNumeric(strInstructionValue9) Then
                    Dim sFrac As Single = CType(strInstructionValue9, Single)
                    Dim sFrac_In_Fraction As String = GeneralMath.ConvertDecimalToFraction(sFrac, 0.015625, TormeVex.GeneralMath.RoundDirection.NEAREST) & """"
                    Dim oInstruction2 As New MultilevelBomInstruction(strInstructionName9 & " (Fractional Inches)", sFrac_In_Fraction)
                    oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction2)
                End If
            End If
        End If

        ' Slot 10 is the last one; ten is the fixed limit of caller-supplied instructions per
        ' part.
        If strInstructionName10 <> "-" Then
            oInstruction = New MultilevelBomInstruction(strInstructionName10, strInstructionValue10)
            oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction)

            If oInstruction.Name = "Cut Length" Or oInstruction.Name = "Part Length" Or _
                oInstruction.Name = "Rough Opening Width" Or oInstruction.Name = "Rough Opening Height" Or oInstruction.Name = "Part Width" Then
                If IsNumeric(strInstructionValue10) Then
                    Dim sFrac As Single = CType(strInstructionValue10, Single)
                    Dim sFrac_In_Fraction As String = GeneralMath.ConvertDecimalToFraction(sFrac, 0.015625, TormeVex.GeneralMath.RoundDirection.NEAREST) & """"
                    Dim oInstruction2 As New MultilevelBomInstruction(strInstructionName10 & " (Fractional Inches)", sFrac_In_Fraction)
                    oAssembly.Parts(oAssembly.Parts.Count - 1).Instructions.Add(oInstruction2)
                End If
            End If
        End If


        ''The assumption in the folowing code is: If the lookup table is not specified in the
        ''End User Settings there will not be a part ID. In that case this code checks to 
        ''see if there is a "Profile" instruction. If there is a Profile instruction we use
        ''that value instead of the blank part ID.
        If oPart.ID = "" Or strTableID = "" Then
            ' This branch runs when no table ID was given or the lookup returned empty. VB string
            ' "=" treats Nothing as "", so a Nothing ID also qualifies. The first fallback is
            ' strLookupAttr1, which may itself be empty.
            oPart.ID = strLookupAttr1
            ''Otherwise use the Profile instruction if it exists.
            If oPart.Instructions("Profile") IsNot Nothing Then
                ' A Profile value overrides strLookupAttr1 here. When a table ID was given and the
                ' lookup returned an ID, this branch is skipped and any Profile instruction leaves
                ' that ID alone. A Nothing result from the indexer counts as no Profile.
                oPart.ID = oPart.Instructions("Profile").Value
            End If
        End If

    End Sub

End Class
