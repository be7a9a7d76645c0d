' Builds assembly-instruction entries for a sub mull group, taken from the group of the first
' window in Common.Windows. One routine gathers every member window's product sequence code onto
' each "Parent Window Assembly Instructions" BOM row. The other copies selected instructions from
' the windows' own multilevel BOMs onto a common assembly BOM, using the list built by the
' quality-assurance function. Those instructions go across either as they are or as one combined
' value per unit location.
Imports WeltaRia
Imports TormeVex
Imports System.Reflection
Imports WeltaRia.PKLibrary.Helpers.Win

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' For each matching row, the window sequences are joined with " - ": windows with sequences A
    ''' and B give " - A - B", trimmed later to "A - B".
    ''' </summary>
    Private Sub AddAllProductSequencesInstruction(ByVal Common As VSACommon)

        Dim oSMG As SubMullGroup = GetSMGFromWindow(Common.Windows.Item(0))
        ' This is declared once, outside the row loop, so the per-window entries from every
        ' matching row accumulate in it.
        Dim oProductSequencelist As New MultilevelBomInstructionList
        '---------------------------------------
        'Sub Mull Group.
        For intRowIndex As Integer = 0 To Common.MultiLevelBOM.Count - 1
            If Common.MultiLevelBOM(intRowIndex).Name = "Parent Window Assembly Instructions" Then
                Dim strAllProductSequences As String = ""
                For Each oWindow As AWindow In oSMG.WIDs
                    Dim oBomInstructionProductSequences As MultilevelBomInstruction
                    Dim strProductSequence As String = CustomString("ReturnProductSequenceCodeFrame", Common, oWindow)
                    strAllProductSequences = strAllProductSequences & " - " & strProductSequence
                    oBomInstructionProductSequences = New MultilevelBomInstruction("Product Sequence", strProductSequence)
                    oProductSequencelist.Add(oBomInstructionProductSequences)
                Next

                ' This drops only the leading separator; with no windows in the group the string
                ' stays empty and is still added as "All Product Sequences".
                If strAllProductSequences.StartsWith(" - ") Then
                    strAllProductSequences = strAllProductSequences.Remove(0, 3)
                End If

                Dim bomInstruction As New MultilevelBomInstruction("All Product Sequences", strAllProductSequences)
                Common.MultiLevelBOM(intRowIndex).Instructions.Add(bomInstruction)
                ' A row that already has a "Product Sequence" keeps it. Otherwise the collected
                ' list is sorted and the value of its last entry is added. Which entry sorts last
                ' depends on the list's Sort comparison.
                If Common.MultiLevelBOM(intRowIndex).Instructions.Item("Product Sequence") Is Nothing Then
                    If oProductSequencelist.Count > 0 Then
                        oProductSequencelist.Sort()
                        Dim intLastIndex As Integer = oProductSequencelist.Count - 1
                        Dim strLastProductSequence As String = oProductSequencelist.Item(intLastIndex).Value
                        Dim bomInstructionProductSequence As New _
                        MultilevelBomInstruction("Product Sequence", oProductSequencelist.Item(intLastIndex).Value)
                        Common.MultiLevelBOM(intRowIndex).Instructions.Add(bomInstructionProductSequence)
                    End If
                End If
            End If

        Next

    End Sub
    ''' <summary>
    ''' Copies the group's quality-assurance instructions onto the common assembly BOM, choosing
    ''' between a direct copy and a per-unit combined value.
    ''' </summary>
    Private Sub AddUnitAssemlyInstructionsToCommonInstuctions(ByVal Common As VSACommon, ByVal oCommonInstuctionsAssembly As CommonLibrary.MultilevelBom)
        Dim oSMG As SubMullGroup = GetSMGFromWindow(Common.Windows.Item(0))
        ' This is set when any mull in the group has the type FieldMull, compared by the type's
        ' string name.
        Dim bMainnFieldMullExists As Boolean = False
        For Each oMull As Mull In oSMG.Mulls
            If oMull.MullType.ToString = "FieldMull" Then
                bMainnFieldMullExists = True
                Exit For
            End If
        Next
        Dim oInstructionList As CommonLibrary.MultilevelBomInstructionList = CreateQualityAssuranceInstuctionList(oSMG)
        ' With no mulls, or with a field mull, each listed instruction object is added as is,
        ' skipping names the common BOM already holds.
        If oSMG.Mulls.Count = 0 Or bMainnFieldMullExists = True Then

            For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oInstructionList
                If oCommonInstuctionsAssembly.Instructions.Item(oInstruction.Name) Is Nothing Then
                    oCommonInstuctionsAssembly.Instructions.Add(oInstruction)
                End If
            Next
        ElseIf oSMG.Mulls.Count > 0 Then
            For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oInstructionList
                Dim strInstructionName As String = oInstruction.Name
                Dim strInstructionValue As String = ""
                ' Otherwise the value names every unit location. Units L1 with "Yes" and L2
                ' lacking the instruction give "L1: Yes, L2: N/A". BOMs without a "Unit Location
                ' ID" add nothing.
                If oCommonInstuctionsAssembly.Instructions.Item(oInstruction.Name) Is Nothing Then
                    For Each oWid As AWindow In oSMG.WIDs
                        If Not oWid.MultiLevelBOM Is Nothing Then
                            For Each oBom As CommonLibrary.MultilevelBom In oWid.MultiLevelBOM
                                If Not oBom.Instructions.Item("Unit Location ID") Is Nothing Then

                                    Dim strUniObjectLocationID As String = oBom.Instructions.Item("Unit Location ID").Value
                                    If oBom.Instructions.Item(oInstruction.Name) Is Nothing Then
                                        strInstructionValue = strInstructionValue & strUniObjectLocationID & ": N/A, "
                                    Else
                                        strInstructionValue = strInstructionValue & strUniObjectLocationID & ": " & oBom.Instructions.Item(oInstruction.Name).Value & ", "
                                    End If
                                End If
                            Next
                        End If
                    Next
                    ' This removes the trailing ", ". If no BOM had a unit location the value
                    ' stays empty, yet the instruction is still added.
                    If strInstructionValue.EndsWith(", ") Then
                        strInstructionValue = strInstructionValue.Remove(strInstructionValue.Length - 2, 2)
                    End If

                    AddNewAssemblyInstruction(oCommonInstuctionsAssembly, strInstructionName, strInstructionValue)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Walks every BOM of every window in the group and keeps instructions whose names fall in one
    ''' of two fixed sets. At most one instruction is kept per name.
    ''' </summary>
    Private Function CreateQualityAssuranceInstuctionList(ByVal oSMG As SubMullGroup) As CommonLibrary.MultilevelBomInstructionList
        Dim oQualityAssuranceInstuctionList As New CommonLibrary.MultilevelBomInstructionList
        For Each oWid As AWindow In oSMG.WIDs
            If Not oWid.MultiLevelBOM Is Nothing Then
                For Each oBom As CommonLibrary.MultilevelBom In oWid.MultiLevelBOM
                    For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oBom.Instructions
                        ' A name is skipped only after an instruction of that name was added. A
                        ' rejected "No" from one window therefore does not block a later value
                        ' from another window.
                        If oQualityAssuranceInstuctionList.Item(oInstruction.Name) Is Nothing Then
                            Select Case oInstruction.Name
                                ' Instructions with these names are kept whatever their value.
                                Case "Divided Lites", "Door Hardware", "Frame Assembly", "Hardware Color", "Fixed Sash", "Product Type", _
                                   "Screen", "Screen Color", "Mesh Type", "Screen(s) Applied", "Shape"
                                    oQualityAssuranceInstuctionList.Add(oInstruction)
                                Case "Auxiliary Security Lock", "Top Sash Handle", "Crank Handle Loose", "Sash Limiter", "Balance Cover", "Bypass Handle", "Handle(s) Shipped Loose", "Reverse Operation", _
                                   "Nite Latch/Fall Protection"
                                    ' These are kept for any value other than "No", including an
                                    ' empty one.
                                    If oInstruction.Value <> "No" Then
                                        oQualityAssuranceInstuctionList.Add(oInstruction)
                                    End If
                            End Select
                        End If

                    Next
                Next
            End If
        Next
        ' The list holds the instruction objects found in the window BOMs, which callers add
        ' directly to the common BOM.
        Return oQualityAssuranceInstuctionList
    End Function
End Class
