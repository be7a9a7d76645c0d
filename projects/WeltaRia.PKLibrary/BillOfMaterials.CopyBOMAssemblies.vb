' Builds copies of multilevel bill-of-materials trees and reshapes them. CopyBOMAssemblies and
' CopyBOMParts copy one assembly or part, rebuilding its instructions by name but leaving out the
' RemoveAssembly marker. CopyAllSubAssembliesWithParts and CopyAdditionalLinePartsToNewAssemblies
' walk a tree with those two routines and mark each source they have handled with a RemoveAssembly
' instruction, so a marked source is skipped on later copies and passes. CheckPartValues hands
' every BOM tree reachable from the common object, its windows and the additional lines to
' CheckPartValues_FindPartsAndChildAssemblies.
Imports System.Data.OleDb
Imports WeltaRia.PKLibrary.ProductKit.Interface
Imports TormeVex

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials


#Region "---Public Functions---"

    ''' <summary>
    ''' The passed-in oNewAssembly is replaced by a fresh object, so callers must use the return
    ''' value. Child assemblies are not copied here; CopyAllSubAssembliesWithParts recurses for
    ''' them.
    ''' </summary>
    Private Function CopyBOMAssemblies(ByVal oNewAssembly As TormeVex.MultilevelBom, ByVal oCopyAssembly As TormeVex.MultilevelBom, ByVal bCopyRoutings As Boolean, ByVal bCopyParts As Boolean) As TormeVex.MultilevelBom


        oNewAssembly = New TormeVex.MultilevelBom
        oNewAssembly.Name = oCopyAssembly.Name
        oNewAssembly.Value = oCopyAssembly.Value
        oNewAssembly.PartNumber = oCopyAssembly.PartNumber
        oNewAssembly.BomAssemblyType = oCopyAssembly.BomAssemblyType
        oNewAssembly.Description = oCopyAssembly.Description
        oNewAssembly.Capacity = oCopyAssembly.Capacity
        oNewAssembly.DrawingReferenceID = oCopyAssembly.DrawingReferenceID
        oNewAssembly.Exist = oCopyAssembly.Exist
        oNewAssembly.Group = oCopyAssembly.Group
        oNewAssembly.LotNumber = oCopyAssembly.LotNumber
        oNewAssembly.LotNumber2 = oCopyAssembly.LotNumber2
        oNewAssembly.Machine = oCopyAssembly.Machine
        oNewAssembly.NewLot = oCopyAssembly.NewLot
        oNewAssembly.ReferenceID = oCopyAssembly.ReferenceID
        oNewAssembly.LotNumber2 = oCopyAssembly.LotNumber2
        oNewAssembly.Rush = oCopyAssembly.Rush
        oNewAssembly.ScriptHistory = oCopyAssembly.ScriptHistory
        oNewAssembly.SpecialOrder = oCopyAssembly.SpecialOrder
        oNewAssembly.WarehouseLocation = oCopyAssembly.WarehouseLocation
        oNewAssembly.Rush = oCopyAssembly.Rush
        oNewAssembly.RouteCode = oCopyAssembly.RouteCode


        ' Instructions are rebuilt as new objects with the same name and value. A name already on
        ' the copy is added only once, and the two export entries and the RemoveAssembly marker
        ' are dropped.
        For Each oMBomILI As TormeVex.MultilevelBomInstruction In oCopyAssembly.Instructions
            If oNewAssembly.Instructions.Item(oMBomILI.Name) Is Nothing Then
                If Not oMBomILI.Name = "Export Code" And Not oMBomILI.Name = "Export Description" And Not oMBomILI.Name = "RemoveAssembly" Then
                    Dim sName As String = ""
                    Dim sValue As String = ""
                    sName = oMBomILI.Name
                    sValue = oMBomILI.Value
                    Dim oInstruction As TormeVex.MultilevelBomInstruction
                    oInstruction = New CommonLibrary.MultilevelBomInstruction(sName, sValue)
                    oNewAssembly.Instructions.Add(oInstruction)
                End If
            End If
        Next

        ' Parts already marked RemoveAssembly are left out of the copy, for example parts that
        ' CopyAdditionalLinePartsToNewAssemblies has moved into their own assembly.
        If bCopyParts Then
            For Each oCopyILI As TormeVex.MultilevelBomPart In oCopyAssembly.Parts
                If oCopyILI.Instructions.Item("RemoveAssembly") Is Nothing Then
                    Dim oNewPart As New TormeVex.MultilevelBomPart
                    oNewPart = CopyBOMParts(oNewPart, oCopyILI)
                    oNewAssembly.Parts.Add(oNewPart)
                End If
            Next
        End If


        ' Workstations are added as the same objects the source holds, not as copies, so the
        ' source and the copy share them.
        If bCopyRoutings = True Then
            For Each oWorkstation As TormeVex.Scheduling.Workstation In oCopyAssembly.Routing
                oNewAssembly.Routing.Add(oWorkstation)
            Next
        Else
            ' Without routing copy, only the Bradedor Purchasing workstation is kept.
            For Each oWorkstation As TormeVex.Scheduling.Workstation In oCopyAssembly.Routing
                If oWorkstation.Name = "Bradedor Purchasing" Then
                    oNewAssembly.Routing.Add(oWorkstation)
                End If
            Next
        End If

        Return oNewAssembly


    End Function

    ''' <summary>
    ''' As in CopyBOMAssemblies, the argument object is replaced, and only the return value matters.
    ''' </summary>
    Private Function CopyBOMParts(ByVal oNewPart As TormeVex.MultilevelBomPart, ByVal oCopyPart As TormeVex.MultilevelBomPart) As TormeVex.MultilevelBomPart

        oNewPart = New TormeVex.MultilevelBomPart
        oNewPart.Description = oCopyPart.Description
        oNewPart.ID = oCopyPart.ID
        oNewPart.IsReplacement = oCopyPart.IsReplacement
        oNewPart.LotNumber = oCopyPart.LotNumber
        oNewPart.Machine = oCopyPart.Machine
        oNewPart.NewLot = oCopyPart.NewLot
        oNewPart.Purchased = oCopyPart.Purchased
        oNewPart.SpecialOrder = oCopyPart.SpecialOrder
        oNewPart.Value = oCopyPart.Value
        oNewPart.WarehouseLocation = oCopyPart.WarehouseLocation
        oNewPart.WorkCenter = oCopyPart.WorkCenter

        ' Uses the same duplicate-name rule as assemblies, but only the RemoveAssembly marker is
        ' filtered, so export instructions stay on parts.
        For Each oMBomILI As TormeVex.MultilevelBomInstruction In oCopyPart.Instructions
            If oNewPart.Instructions.Item(oMBomILI.Name) Is Nothing And Not oMBomILI.Name = "RemoveAssembly" Then
                Dim sName As String = ""
                Dim sValue As String = ""
                sName = oMBomILI.Name
                sValue = oMBomILI.Value
                Dim oInstruction As TormeVex.MultilevelBomInstruction
                oInstruction = New CommonLibrary.MultilevelBomInstruction(sName, sValue)
                oNewPart.Instructions.Add(oInstruction)
            End If
        Next

        Return oNewPart


    End Function

    'Copy All sub-assemblies along with the part on the assemblyline
    Private Sub CopyAllSubAssembliesWithParts(ByVal oAssembly As TormeVex.MultilevelBom, ByVal oParentAssemblyALI As MultilevelBom, ByVal bCopyRoutings As Boolean)
        ' A single marker instance is shared by every sub-assembly marked in this call, and the
        ' checks here look only at its name.
        Dim oILI As New TormeVex.MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        For Each oSubAssembly As MultilevelBom In oAssembly
            If oSubAssembly.Instructions.Item(oILI.Name) Is Nothing Then

                Dim oNewSubAssembly As New MultilevelBom
                oNewSubAssembly = CopyBOMAssemblies(oNewSubAssembly, oSubAssembly, bCopyRoutings, True)
                oParentAssemblyALI.Add(oNewSubAssembly)
                ' Recursing from the source child into its new copy rebuilds the whole subtree
                ' under oParentAssemblyALI.
                CopyAllSubAssembliesWithParts(oSubAssembly, oNewSubAssembly, bCopyRoutings)
                ' The source is marked only after its subtree is copied. A later call over the
                ' same tree therefore skips it, and the marker never reaches the copy because
                ' CopyBOMAssemblies filters it out.
                oSubAssembly.Instructions.Add(oILI)
            End If
        Next
    End Sub

    Private Sub CopyAdditionalLinePartsToNewAssemblies(ByVal oParentAssembly As TormeVex.MultilevelBom, ByVal oAssembly As TormeVex.MultilevelBom)
        Dim oILI As New TormeVex.MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        ' Cutstock assemblies and assemblies with one part are never split, but their children are
        ' still visited below.
        If Not oAssembly.Name = "Cutstock" Then
            If oAssembly.Parts.Count > 1 Then
                Dim blnExtruMill As Boolean = False
                Dim blnExtruRoute As Boolean = False
                Dim blnWoodPart As Boolean = False
                ' The first pass records whether mill-colour and non-mill aluminum extrusions are
                ' present among the parts.
                For Each oPart As MultilevelBomPart In oAssembly.Parts
                    If GetInstructionValues(oPart.Instructions("Part Class")) = "Aluminum Extrusion" And GetInstructionValues(oPart.Instructions("Color")) = "Mill" Then
                        blnExtruMill = True
                    ElseIf GetInstructionValues(oPart.Instructions("Part Class")) = "Aluminum Extrusion" And Not GetInstructionValues(oPart.Instructions("Color")) = "Mill" Then
                        blnExtruRoute = True
                    ElseIf GetInstructionValues(oPart.Instructions("Part Class")) = "Wood Part" Then
                        blnWoodPart = True
                    End If
                Next
                ' Splitting happens only when the assembly does not hold both kinds of extrusion.
                ' For example, parts {mill extrusion, wood part, screw} give ExtruMill True and
                ' ExtruRoute False, so the wood part and the screw each get their own child
                ' assembly while the extrusion stays.
                If Not (blnExtruMill And blnExtruRoute) Then

                    For Each oPart As MultilevelBomPart In oAssembly.Parts
                        ' Together, the two negated terms exclude every Aluminum Extrusion
                        ' whatever its colour, so only non-extrusion parts are moved.
                        If Not (GetInstructionValues(oPart.Instructions("Part Class")) = "Aluminum Extrusion" And GetInstructionValues(oPart.Instructions("Color")) = "Mill") And Not (GetInstructionValues(oPart.Instructions("Part Class")) = "Aluminum Extrusion" And Not GetInstructionValues(oPart.Instructions("Color")) = "Mill") Then
                            ' The new child copies the parent's properties, instructions and full
                            ' routing but none of its parts. It is renamed to the part's
                            ' description and holds only that part, and the original part is then
                            ' marked RemoveAssembly.
                            Dim oNewAssembly As TormeVex.MultilevelBom = CopyBOMAssemblies(New TormeVex.MultilevelBom, oAssembly, True, False)
                            Dim oNewPart As TormeVex.MultilevelBomPart = CopyBOMParts(New TormeVex.MultilevelBomPart, oPart)
                            oNewAssembly.Name = oPart.Description
                            oNewAssembly.Parts.Add(oNewPart)
                            oAssembly.Add(oNewAssembly)
                            oPart.Instructions.Add(oILI)
                        End If
                    Next
                End If
            End If
        End If
        ' The recursion also reaches the children just added; each holds a single part, so it is
        ' not split again. oParentAssembly is passed down unchanged.
        For Each oSubAssembly As MultilevelBom In oAssembly
            Call CopyAdditionalLinePartsToNewAssemblies(oParentAssembly, oSubAssembly)
        Next
        ' Runs after all children have been processed, on this assembly's own parts, including
        ' those marked above.
        BFilterBOMPartListAssembliesOnly(oAssembly.Parts, oAssembly)
    End Sub

    ''' <summary>
    ''' Visits BOM trees from four sources in turn: the common BOM, each window's BOM, each window
    ''' set's parent-group additional lines, and the common additional lines.
    ''' </summary>
    Private Sub CheckPartValues(ByVal Common As WeltaRia.AVSACommon)

        For Each oMultilevelBom As TormeVex.MultilevelBom In Common.MultiLevelBOM
            CheckPartValues_FindPartsAndChildAssemblies(oMultilevelBom, Common, Common)
        Next

        ' Windows with no BOM are skipped, and window trees are still passed Common as their
        ' owner, not the window.
        For Each oWindowItem As WeltaRia.AWindow In Common.Windows
            If Not oWindowItem.MultiLevelBOM Is Nothing Then
                For Each oMultilevelBom As TormeVex.MultilevelBom In oWindowItem.MultiLevelBOM
                    CheckPartValues_FindPartsAndChildAssemblies(oMultilevelBom, Common, Common)
                Next
            End If
        Next
        ' For additional lines, whether they come from a window set's parent group or from Common,
        ' the line itself is passed as the second argument and Common stays third.
        For Each oWindowSetItem As WeltaRia.Windowset In Common.WindowSets
            For i As Integer = 0 To oWindowSetItem.ParentWindowGroup.AdditionalLines.Count - 1

                For Each oMultilevelBom As TormeVex.MultilevelBom In oWindowSetItem.ParentWindowGroup.AdditionalLines(i).MultiLevelBOM
                    CheckPartValues_FindPartsAndChildAssemblies(oMultilevelBom, oWindowSetItem.ParentWindowGroup.AdditionalLines(i), Common)
                Next

            Next
        Next
        For i As Integer = 0 To Common.AdditionalLines.Count - 1
            For Each oMultilevelBom As TormeVex.MultilevelBom In Common.AdditionalLines(i).MultiLevelBOM
                CheckPartValues_FindPartsAndChildAssemblies(oMultilevelBom, Common.AdditionalLines(i), Common)
            Next
        Next
    End Sub

#End Region


End Class
