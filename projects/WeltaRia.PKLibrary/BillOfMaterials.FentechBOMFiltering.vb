' Prepares a window's multilevel bills of materials for Fentech production by changing the trees
' of both Common and oWindow in place. The "Common Instructions" assembly gets a "BOM_Fentech"
' instruction and its routing cut down to planning. Every top-level assembly of oWindow except
' "Unit" is marked with one shared remove instruction, and the Unit assembly is trimmed according
' to the "Unit Type" answer. A nested walk down to four levels of sub-assemblies then strips
' instructions whose names start with a four-digit, capital-letter part prefix, zeroes positive
' part values and adds a Fen-Tech parts-list instruction for certain profile codes. Glass
' sub-assemblies are copied into a side list during the walk and attached to the Unit assembly
' only after the final unit filter has run.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports ZALDETIA.UserLibrary
Imports TormeVex.Scheduling
Imports System.Windows.Forms
Imports TormeVex
Imports System.text

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "FenTech"

    ''' <summary>
    ''' Nothing is returned; all results are changes to the assemblies, parts, instructions and
    ''' routings reachable from Common and oWindow.
    ''' </summary>
    Private Sub FentechBOMFiltering(ByVal Common As VSACommon, ByVal oWindow As AWindow)

        'Exclude instructions containing Fentech Part regular expressions.  
        'The expression is a 4 digit number followed by a capital letter
        '1.	4 digits
        '2.	Followed by a Capital letter [ = regular expression found in old knockout code]
        '3.	Followed by a <Space>/<Dash>/<Space> combo
        Dim oRgxFentechPart As New Regex("^[0-9][0-9][0-9][0-9][A-Z][ ][-][ ]")
        ' Instruction names are copied into this list before matching, so removal acts on a
        ' separate list instead of the Instructions collection being looped over. Against the
        ' pattern above, "1234A - Sill" matches, while "1234a - Sill" (lower-case letter),
        ' "1234A-Sill" (no spaces around the dash) and "12345 - Sill" (fifth character not a
        ' capital) do not.
        Dim lstOfInstForRemoval As New List(Of String)

        ' One instruction object is built here, and the same instance is added to every part and
        ' assembly marked for removal below.
        Dim oRemoveInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")

        Dim oNewFormCommonAssembly As MultilevelBom
        ' Loop variable for oWindow's top-level assemblies; the Stiles and Rails walk further down
        ' runs inside that same loop, so it covers every top-level assembly and not only "Unit".
        Dim oNewFormUnitAssembly As MultilevelBom

        'Clean up the Common Instructions assembly first - new form wraps if too long
        If Common.MultiLevelBOM.Count > 0 Then

            'Find the Common instructions assembly, set it to wrap and add another instruction for wrapping just the tops of parts
            For Each oNewFormCommonAssembly In Common.MultiLevelBOM
                ' Only assemblies named exactly "Common Instructions" reach the ElseIf branch;
                ' every other name is skipped.
                If oNewFormCommonAssembly.Name <> "Common Instructions" Then
                    Continue For
                ElseIf oNewFormCommonAssembly.Name = "Common Instructions" Then
                    AddNewAssembyInstruction(oNewFormCommonAssembly, "BOM_Fentech", True)
                    'move the workstations
                    Dim lstWorkstation As New ArrayList
                    ' A new routing is built that holds only workstations named "Manawa Planning";
                    ' every other workstation falls into the empty Case Else and is dropped. For
                    ' example, a routing of three stations with one "Manawa Planning" ends with
                    ' just that one.
                    For Each oWorkstation As Workstation In oNewFormCommonAssembly.Routing
                        Select Case oWorkstation.Name
                            Case "Manawa Planning"
                                lstWorkstation.Add(oWorkstation)
                            Case Else

                        End Select
                    Next
                    ' The filtered list replaces Routing wholesale, so the order of the kept
                    ' workstations is their original order.
                    oNewFormCommonAssembly.Routing = lstWorkstation
                End If
            Next

            'filter the wrapping assemblies
            AFilterWrappingBOMAssemblies(Common, Common.MultiLevelBOM(0))

        End If

        ' Glass sub-assemblies copied during the walk collect here and are added to the Unit
        ' assembly at the very end.
        Dim currMultiLevelBOMList As New MultilevelBomList()
        ' Stays Nothing when oWindow has no top-level assembly named "Unit", and in that case the
        ' copied glass assemblies are never attached.
        Dim currUnitMultLvlBOM As MultilevelBom = Nothing

        Dim oQuestionResult As Object

        ' The "Unit Type" answer decides how the Unit assembly is trimmed. It is held as Object,
        ' so the tests against "Complete Unit" and "Component Part Kit" are late-bound; any other
        ' answer leaves the Unit parts to AFilterBOMParts alone.
        oQuestionResult = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")

        'Add the remove instruction to all parts
        For Each oNewFormUnitAssembly In oWindow.MultiLevelBOM
            ' Marking a non-Unit assembly does not stop the walk below from visiting its
            ' sub-assemblies.
            If oNewFormUnitAssembly.Name <> "Unit" Then
                oNewFormUnitAssembly.Instructions.Add(oRemoveInstruction)
            ElseIf oNewFormUnitAssembly.Name = "Unit" Then
                'for now remove all parts from the unit assembly for all unit types
                If oQuestionResult = "Complete Unit" Then
                    ' For a complete unit, only parts whose ID contains "Fentech" escape the
                    ' remove instruction. The test is case-sensitive, so an ID containing
                    ' "FENTECH" is still marked.
                    For Each oPart As MultilevelBomPart In oNewFormUnitAssembly.Parts
                        If oPart.ID.Contains("Fentech") = False Then
                            oPart.Instructions.Add(oRemoveInstruction)
                        End If
                    Next
                    ' For each Unit sub-assembly, the names of its own instructions are gathered,
                    ' and those carrying the part-number prefix are removed from it.
                    For Each oUceSubAssembly As MultilevelBom In oNewFormUnitAssembly
                        For Each oInstruction As MultilevelBomInstruction In oUceSubAssembly.Instructions
                            lstOfInstForRemoval.Add(oInstruction.Name)
                        Next
                        lstOfInstForRemoval.Sort()
                        'Remove the instructions with the 4 digit number plus capital letter in the description

                        For Each sInst As String In lstOfInstForRemoval
                            If oRgxFentechPart.IsMatch(sInst) Then
                                RemovePartInstruction(oUceSubAssembly.Instructions, sInst)
                            End If
                        Next
                    Next
                ElseIf oQuestionResult = "Component Part Kit" Then
                    ' For a component part kit, non-Fentech glazing-bead parts are moved into this
                    ' new "Glazing Bead" assembly, and other non-Fentech parts are marked for
                    ' removal.
                    Dim newMBR As New MultilevelBom("Glazing Bead", 1)
                    Dim newPart As MultilevelBomPart
                    For Each oPart As MultilevelBomPart In oNewFormUnitAssembly.Parts
                        Dim newMBP As MultilevelBomPart
                        ' A part is marked here when its ID lacks "Fentech" and its description
                        ' lacks "Glazing Bead". The bead test that follows checks "Fentech" in the
                        ' description, not in the ID.
                        If oPart.ID.Contains("Fentech") = False And oPart.Description.Contains("Glazing Bead") = False Then
                            oPart.Instructions.Add(oRemoveInstruction)
                        End If
                        If oPart.Description.Contains("Glazing Bead") = True And oPart.Description.Contains("Fentech") = False Then
                            ' Only a positive value is zeroed before copying, so a bead with value
                            ' 12 is copied with 0, while a negative value is copied unchanged.
                            If oPart.Value > 0 Then
                                oPart.Value = 0
                            End If
                            newMBP = New MultilevelBomPart
                            ' CopyBOMParts fills the fresh part from oPart, and the copy goes into
                            ' the new assembly. The original is then marked for removal, so the
                            ' bead remains only under "Glazing Bead".
                            newPart = CopyBOMParts(newMBP, oPart)
                            newMBR.Parts.Add(newPart)
                            oPart.Instructions.Add(oRemoveInstruction)
                        End If
                    Next

                    'need to add an assembly to the list
                    If newMBR.Parts.Count > 0 Then
                        ' The new assembly is added only when at least one bead was moved. Each
                        ' Unit instruction is then pushed to all Unit sub-assemblies, the new one
                        ' included.
                        oNewFormUnitAssembly.Add(newMBR)

                        For Each oNewFormUnitAssemblyInstruction As MultilevelBomInstruction In oNewFormUnitAssembly.Instructions
                            AddAssembyInstructionToAllSubassemblies(oNewFormUnitAssembly, oNewFormUnitAssemblyInstruction)
                        Next
                    End If
                End If

                ' Runs for the Unit assembly whatever the unit type, after the type-specific
                ' marking above.
                AFilterBOMParts(oNewFormUnitAssembly)
                currUnitMultLvlBOM = oNewFormUnitAssembly
            End If

            'Stiles and Rails
            For Each oNewFormWindowAssembly As MultilevelBom In oNewFormUnitAssembly
                ' For Frame parts, matching instructions are stripped and positive values zeroed.
                ' Parts with the four listed profile codes also get a Fen-Tech parts-list
                ' instruction.
                If oNewFormWindowAssembly.Name = "Frame" Then
                    'Mitered amd cut
                    'Set Unit Price to Zero
                    For Each oPart As MultilevelBomPart In oNewFormWindowAssembly.Parts
                        For Each sInst As MultilevelBomInstruction In oPart.Instructions
                            lstOfInstForRemoval.Add(sInst.Name)
                        Next
                        lstOfInstForRemoval.Sort()

                        For Each sInst As String In lstOfInstForRemoval
                            If oRgxFentechPart.IsMatch(sInst) Then
                                RemovePartInstruction(oPart.Instructions, sInst)
                            End If
                        Next
                        If oPart.Value > 0 Then
                            oPart.Value = 0
                        End If
                        'get the instruction values
                        Dim sNewFormShape As String = GetInstructionValues(oPart.Instructions.Item("Profile"))
                        ' sNewFormShape holds the part's "Profile" instruction value, and
                        ' sNewFormProfile holds the assembly's "Shape Name" value, or "Radius"
                        ' when that instruction is absent. For example, a part with Profile MW043
                        ' in an assembly without Shape Name gets the parts-list instruction with
                        ' "Radius" passed.
                        Dim sNewFormProfile As String = "Radius"
                        If oNewFormWindowAssembly.Instructions.Item("Shape Name") Is Nothing = False Then
                            sNewFormProfile = oNewFormWindowAssembly.Instructions.Item("Shape Name").Value
                        End If
                        'MW019 New Unit Transom Angle
                        'MW043 New French Door Transom Angle
                        'MW062 New 3 Panel Slider Top Rail Angle
                        'MW063 2 Panel Slider Angle
                        If sNewFormShape = "MW019" Or sNewFormShape = "MW043" Or sNewFormShape = "MW062" Or sNewFormShape = "MW063" Then
                            AddNewPartInstruction(oPart, "1342K - Fen-Tech Parts List", sNewFormProfile)
                        End If
                    Next
                ElseIf oNewFormWindowAssembly.Name.Contains("Stop") Then
                    'Glazing Beads
                    'Set Unit Price to Zero
                    For Each oPart As MultilevelBomPart In oNewFormWindowAssembly.Parts
                        ' Assemblies whose name contains "Stop" only have matching instructions
                        ' stripped and positive values zeroed; no instruction is added.
                        For Each sInst As MultilevelBomInstruction In oPart.Instructions
                            lstOfInstForRemoval.Add(sInst.Name)
                        Next
                        lstOfInstForRemoval.Sort()

                        For Each sInst As String In lstOfInstForRemoval
                            If oRgxFentechPart.IsMatch(sInst) Then
                                RemovePartInstruction(oPart.Instructions, sInst)
                            End If
                        Next
                        If oPart.Value > 0 Then
                            oPart.Value = 0
                        End If
                    Next
                End If

                ' Every sub-assembly of each window-level assembly is walked, whichever branch ran
                ' above.
                For Each oNewFormSubAssembly As MultilevelBom In oNewFormWindowAssembly

                    ' Glass sub-assemblies are copied, with all their sub-assemblies, into
                    ' currMultiLevelBOMList. For "Teutonic Series" the original is also marked for
                    ' removal, so the glass survives only as the copy. The series is read from
                    ' Common's first window, so Common.Windows must hold at least one window.
                    If oNewFormSubAssembly.Name.Contains("Glass") Then
                        'Remove from Teutonic made windows
                        If Common.Windows(0).SeriesName = "Teutonic Series" Then
                            Dim oCopyMLB As New MultilevelBom
                            CopyBOMAssembliesWithAllSubAssembliesToMulilevelBOMList(oCopyMLB, oNewFormSubAssembly, True, currMultiLevelBOMList)
                            'all glass has to go
                            oNewFormSubAssembly.Instructions.Add(oRemoveInstruction)
                        Else
                            'Changed at the request of UAT 01/03/2006
                            Dim oCopyMLB As New MultilevelBom
                            CopyBOMAssembliesWithAllSubAssembliesToMulilevelBOMList(oCopyMLB, oNewFormSubAssembly, True, currMultiLevelBOMList)

                        End If
                    Else
                        'Work with the seals and parts
                        'Only for doors
                        lstOfInstForRemoval.Clear()
                        ' Non-glass parts are changed only when their description lacks "Glazing
                        ' Bead" and oWindow is a sliding door or a sliding-door transom, according
                        ' to the CSSharedFunctions checks. The CType to WeltaRia.Window throws if
                        ' oWindow is another AWindow type.
                        For Each oNewFormPart As MultilevelBomPart In oNewFormSubAssembly.Parts
                            'Set Unit Price to Zero
                            If oNewFormPart.Description.Contains("Glazing Bead") = False Then
                                If CSSharedFunctions.CC_IsFSCSlidingDoor(CType(oWindow, WeltaRia.Window)) Or CSSharedFunctions.CC_IsFSCSlidingDoorTransom(CType(oWindow, WeltaRia.Window)) Then
                                    For Each sInst As MultilevelBomInstruction In oNewFormPart.Instructions
                                        lstOfInstForRemoval.Add(sInst.Name)
                                    Next
                                    lstOfInstForRemoval.Sort()

                                    For Each sInst As String In lstOfInstForRemoval
                                        If oRgxFentechPart.IsMatch(sInst) Then
                                            RemovePartInstruction(oNewFormPart.Instructions, sInst)
                                        End If
                                    Next
                                    'Removing the wording "Glazing Bead" puts it back into the cutlist.  
                                    If oNewFormPart.Description.Contains("Glazing Bead") = True And oNewFormPart.Description.Contains("Fentech") = False Then
                                        If oNewFormPart.Value > 0 Then
                                            oNewFormPart.Value = 0
                                        End If
                                    Else
                                        If oNewFormPart.Value > 0 Then
                                            oNewFormPart.Value = 0
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If

                    ' Third-level assemblies whose name contains "Interior Stop" keep their parts
                    ' unchanged, but their own sub-assemblies are still processed below.
                    For Each oThirdLevelAssembly As MultilevelBom In oNewFormSubAssembly
                        lstOfInstForRemoval.Clear()
                        If oThirdLevelAssembly.Name.Contains("Interior Stop") = False Then
                            For Each oThirdLevelPart As MultilevelBomPart In oThirdLevelAssembly.Parts
                                For Each sInst As MultilevelBomInstruction In oThirdLevelPart.Instructions
                                    lstOfInstForRemoval.Add(sInst.Name)
                                Next
                                lstOfInstForRemoval.Sort()

                                For Each sInst As String In lstOfInstForRemoval
                                    If oRgxFentechPart.IsMatch(sInst) Then
                                        RemovePartInstruction(oThirdLevelPart.Instructions, sInst)
                                    End If
                                Next
                                If oThirdLevelPart.Value > 0 Then
                                    oThirdLevelPart.Value = 0
                                End If
                            Next
                        End If
                        ' Fourth-level parts whose description contains "Stop" are skipped. Others
                        ' are stripped and zeroed, and MW020 or MW040 profiles get the parts-list
                        ' instruction. That instruction uses the "Shape Name" of the window-level
                        ' assembly two levels up, not of this assembly.
                        For Each oFourthLevelAssembly As MultilevelBom In oThirdLevelAssembly
                            lstOfInstForRemoval.Clear()
                            For Each oFourthLevelPart As MultilevelBomPart In oFourthLevelAssembly.Parts
                                If oFourthLevelPart.Description.Contains("Stop") = False Then
                                    For Each sInst As MultilevelBomInstruction In oFourthLevelPart.Instructions
                                        lstOfInstForRemoval.Add(sInst.Name)
                                    Next
                                    lstOfInstForRemoval.Sort()

                                    For Each sInst As String In lstOfInstForRemoval
                                        If oRgxFentechPart.IsMatch(sInst) Then
                                            RemovePartInstruction(oFourthLevelPart.Instructions, sInst)
                                        End If
                                    Next
                                    If oFourthLevelPart.Value > 0 Then
                                        oFourthLevelPart.Value = 0
                                    End If
                                    'get the instruction values
                                    Dim sFourthLevelShape As String = GetInstructionValues(oFourthLevelPart.Instructions.Item("Profile"))
                                    Dim sFourthLevelProfile As String = "Radius"
                                    If oNewFormWindowAssembly.Instructions.Item("Shape Name") Is Nothing = False Then
                                        sFourthLevelProfile = oNewFormWindowAssembly.Instructions.Item("Shape Name").Value
                                    End If
                                    If sFourthLevelShape = "MW020" Or sFourthLevelShape = "MW040" Then
                                        AddNewPartInstruction(oFourthLevelPart, "1342K - Fen-Tech Parts List", sFourthLevelProfile)
                                    End If
                                End If
                            Next
                        Next
                    Next

                Next
            Next
        Next

        'ok; remove all parts and assemblies that cannot be produced in Fentech
        AFilterUnitBOMAssemblies(oWindow)
        ' The copied glass assemblies are attached only after AFilterUnitBOMAssemblies has run, so
        ' that filter never sees them. Without a Unit assembly the copies are dropped.
        If currUnitMultLvlBOM IsNot Nothing Then
            For Each oNewFormClnBOM As MultilevelBom In currMultiLevelBOMList
                currUnitMultLvlBOM.Add(oNewFormClnBOM)
            Next

        End If

    End Sub

#End Region

End Class
