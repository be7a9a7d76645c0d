' Narrows a DataTable of candidate template rows down to the rows whose "Part Type" fits one
' bill-of-materials part. Each row's "Part Type" picks a matching rule, which is tested against
' the part's description text or its instruction values. Whenever a rule matches, that type
' becomes the chosen one, so in most cases the last matching row wins. A second pass then deletes
' every row whose type differs from the choice, so the caller's table is changed in place. A table
' with a single row is returned untouched.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports WeltaRia.VSACommon
Imports WeltaRia.AWindow
Imports WeltaRia.CreateDataSet
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials


#Region "BOM Templates"

    ''' <summary>
    ''' Returns nothing and works on oDT in place; oPart supplies the Description text and the
    ''' Instructions that the rules read.
    ''' </summary>
    Private Sub FinishedPartTemplate_GetPartType(ByVal Common As WeltaRia.VSACommon, ByVal oWIndow As WeltaRia.AWindow, ByVal oPart As MultilevelBomPart, ByVal oDT As DataTable)

        ' With one row there is nothing to choose between, so it is kept as is; an empty table
        ' also passes through, since both loops then do no work.
        If oDT.Rows.Count = 1 Then Exit Sub

        ' Stays empty unless some rule matches; if nothing matches, the removal pass compares
        ' every row with the empty string, so every row with a non-empty type is dropped.
        Dim PartDescription As String = ""
        Dim ninterior_species As String
        Dim nexterior_species As String
        Dim nexterior_Finish As String


        For Each row As DataRow In oDT.Rows
            If Not row("Part Type") Is Nothing Then
                Select Case row("Part Type").ToString
                    Case "Stile"
                        'If part type is Stile grab the row that has the Stile in the description field
                        If oPart.Description.Contains("Stile") And PartDescription <> "Stile Split Edgeband" Then
                            ' Both branches set the same value; the second adds a case-insensitive
                            ' match, so "STILE" or "stile" also count. The guard keeps a Stile row
                            ' from replacing a Stile Split Edgeband choice made by an earlier row.
                            PartDescription = row("Part Type").ToString
                        ElseIf PartDescription <> "Stile Split Edgeband" And (oPart.Description.ToUpper.Contains("STILE") Or oPart.Description.ToUpper.Contains("STILE SPLIT EDGEBAND")) Then
                            PartDescription = row("Part Type").ToString
                        End If
                    Case "Stile Split Edgeband"
                        'If part type is Stile Split grab the row that has the Stile in the description field
                        'If Stile Split Edgeband is present then
                        If oPart.Description.Contains("Stile") Then
                            'grab the species and finish options
                            ninterior_species = GetInstructionValues(oPart.Instructions.Item("Interior Species"))
                            ' These three instruction values are read only when a Stile Split
                            ' Edgeband row is met and the description contains "Stile" with that
                            ' exact casing.
                            nexterior_species = GetInstructionValues(oPart.Instructions.Item("Exterior Species"))
                            nexterior_Finish = GetInstructionValues(oPart.Instructions.Item("Exterior Finish"))
                            'grab the row with the correct stile
                            If nexterior_species = "Pine" And nexterior_Finish <> "Unfinished" And nexterior_Finish <> "" And (ninterior_species = "Mahogany (African)" Or ninterior_species = "Oak" Or ninterior_species = "White Oak") Then
                                ' Chosen only for a Pine exterior that has a finish, over one of
                                ' the three listed interior species. Because the Stile case will
                                ' not overwrite this value, Split Edgeband wins whether its row
                                ' comes before or after the Stile row.
                                PartDescription = row("Part Type").ToString
                            End If
                        End If
                    ' Example: description "Top Rail" with rows Stile, Rail, Head Jamb. The Stile
                    ' tests fail, Rail matches through "Rail" and Head Jamb fails, so only the
                    ' Rail row survives the removal pass.
                    Case "Rail"
                        If oPart.Description.Contains("Rail") Or oPart.Description.Contains("Checkrail") Then
                            PartDescription = row("Part Type").ToString
                        ElseIf oPart.Description.ToUpper.Contains("RAIL") Or oPart.Description.ToUpper.Contains("CHECKRAIL") Then
                            PartDescription = row("Part Type").ToString
                        End If
                    Case "Head Jamb"
                        ' Descriptions naming a Sill are also mapped to the Head Jamb type.
                        If oPart.Description.Contains("Head") Or oPart.Description.Contains("Sill") Then
                            PartDescription = row("Part Type").ToString
                        ElseIf oPart.Description.ToUpper.Contains("HEAD") Or oPart.Description.ToUpper.Contains("SILL") Then
                            PartDescription = row("Part Type").ToString
                        End If
                    Case "Side Jamb"
                        If oPart.Description.Contains("Side") Then
                            PartDescription = row("Part Type").ToString
                        ElseIf oPart.Description.ToUpper.Contains("SIDE") Then
                            PartDescription = row("Part Type").ToString
                        End If
                    Case "Head Track Cover"
                        If oPart.Description.Contains("Head Track Cover") Then
                            PartDescription = row("Part Type").ToString
                        End If
                    Case "Screen Track Cover"
                        If oPart.Description.Contains("Screen Track Cover") Then
                            PartDescription = row("Part Type").ToString
                        End If
                    Case "Interior PDL Bar"
                        ' This type is chosen from instructions rather than the description: a Bar
                        ' Location of Interior or Interior Part, or a Part Type instruction of
                        ' K-Bar.
                        If GetInstructionValues(oPart.Instructions.Item("Bar Location")) = "Interior" Or _
                        GetInstructionValues(oPart.Instructions.Item("Bar Location")) = "Interior Part" Or _
                        GetInstructionValues(oPart.Instructions.Item("Part Type")) = "K-Bar" Then
                            PartDescription = row("Part Type").ToString
                        End If
                    Case "Exterior PDL Bar"
                        ' Only an exact Bar Location of Exterior selects this row.
                        If GetInstructionValues(oPart.Instructions.Item("Bar Location")) = "Exterior" Then
                            PartDescription = row("Part Type").ToString
                        End If
                    Case "Grille Bar"
                        If oPart.Description.Contains("Grille") Then
                            PartDescription = row("Part Type").ToString
                        End If
                    Case "Intermediate Stile/Rail"
                        If oPart.Description.Contains("Stile") Or oPart.Description.Contains("Rail") Then
                            PartDescription = row("Part Type").ToString
                        End If
                    ' Every other type falls here. With a profile other than 9999, the first such
                    ' row is taken only while nothing has been chosen yet, though a later row
                    ' handled by one of the named cases above can still replace it.
                    Case Else
                        'The first 'profiled part' always wins, and is left alone.
                        'If the profile is not '9999', then the first part 'found' wins, and is left alone.
                        If PartDescription = "" And GetInstructionValues(oPart.Instructions.Item("Profile")) <> "9999" Then
                            'If the profile is not '9999', then the first part 'found' wins, and is left alone.
                            PartDescription = row("Part Type").ToString
                        'For straight-stock parts, they win based on the instruction LESS The first profiled part that wins)
                        ElseIf GetInstructionValues(oPart.Instructions.Item("Profile")) = "9999" Then
                            ' Each test needs the row type and the description to share a phrase.
                            ' Wood Panel descriptions also map to Raised Panel, and a later
                            ' matching row replaces an earlier one.
                            If row("Part Type").ToString.Contains("Glazing Bead") And oPart.Description.Contains("Glazing Bead") Then
                                PartDescription = row("Part Type").ToString
                            ElseIf row("Part Type").ToString.Contains("Extension Jamb") And oPart.Description.Contains("Extension Jamb") Then
                                PartDescription = row("Part Type").ToString
                            ElseIf row("Part Type").ToString.Contains("Exterior Casing") And (oPart.Description.Contains("Exterior Casing") Or oPart.Description.Contains("Custom Casing")) Then
                                PartDescription = row("Part Type").ToString
                            ElseIf row("Part Type").ToString.Contains("Interior Mull Casing") And oPart.Description.Contains("Interior Mull Cover") Then
                                PartDescription = row("Part Type").ToString
                            ElseIf row("Part Type").ToString.Contains("Raised Panel") And oPart.Description.Contains("Wood Panel") Then
                                PartDescription = row("Part Type").ToString
                            ElseIf row("Part Type").ToString.Contains("Raised Panel") And oPart.Description.Contains("Raised Panel") Then
                                PartDescription = row("Part Type").ToString
                            ElseIf row("Part Type").ToString.Contains("Flat Panel") And oPart.Description.Contains("Flat Panel") Then
                                PartDescription = row("Part Type").ToString
                            End If
                        End If
                End Select
            End If
        Next

        'Remove all parts that do not match the selected part
        For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
            ' Walks backwards so that RemoveAt does not shift rows still to be checked. The
            ' Object-to-String comparison is late bound, which Option Strict Off allows.
            If oDT.Rows(i)("Part Type") <> PartDescription Then
                oDT.Rows.RemoveAt(i)
            End If
        Next

    End Sub

#End Region
End Class
